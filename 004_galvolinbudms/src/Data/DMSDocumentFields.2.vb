Option Explicit On
Option Strict On

Imports System.Xml
Imports System.Xml.Serialization
Imports talrevik.central.global.definitions
Imports System.ComponentModel

Imports galvolin.common
Imports galvolin.common.out
Imports galvolin.common.out.Locks
Imports galvolin.common.ramain
Imports galvolin.stm
Imports galvolin.stm.Sachbearbeiter
Imports Selvolio.EAkte.Library.WF.Data

Namespace Data


  ''' <summary>
  ''' Metadata of one DMS document with change tracking. Most setters set IsDirty only when the
  ''' value differs, and SetPropertiesAsUnchanged re-initialises the ChangingData fields.
  ''' </summary>
  Public Class DMSDocumentFields

#Region "Declarations"

    ''' <summary>
    ''' Temporary files per attribute type, created on the first add.
    ''' </summary>
    Protected _dicAttributeFileTmp As Dictionary(Of DMSDocument.TAttributeFileType, String) = Nothing

    ''' <summary>
    ''' Types whose file is deleted when it is replaced, removed or reset.
    ''' </summary>
    Protected _hashAttrFileAutoDelete As HashSet(Of DMSDocument.TAttributeFileType) = Nothing
    Private _bThisIsACopyInstance As Boolean = False

    Private _Lock As galvolin.common.out.Locks.FileLock = Nothing
    Private _SyncObject As New Object
    Private Const _LOCK_MASK As String = "DMSDocumentLock_RecordID_{0}"
    Protected Const _LOCK_TIMEOUT_MILLISECONDS As Integer = 60000

    Friend Const C_DSDP_WDM_XML As String = "WDM_XML"

    ''' <summary>
    ''' entity flags
    ''' </summary>
    ''' <remarks></remarks>
    Private _isDirty As Boolean

    Private m_shBenutzer As Short
    ' Erstellender Benutzer
    Private m_shStatus As Short
    ' Aktueller Status
    Private m_dtDokumentdatum As Date?

    ' Datum des Dokumentes
    Private m_dtGeaendert As Date
    ' Wann wurde es geändert
    Friend _BenPostfach As New ChangingData(Of Short)()
    ' Für welchen Benutzer ist die Datei
    Private _DiktatzeichenDocumentOwner As Short
    Friend _HatUnerledigteVerfugungenObject As New ChangingData(Of Boolean)()
    ' Hat das Dokument noch unerledigte Wiedervorlagen.
    ' Note: Das ist ein (ehemaliges) interner Property der DMS-
    ' Komponente, welches nun wieder verwendet wird, um so weniger
    ' ändern zu müssen. Durcch das Interface IDocumentField soll
    ' diese Eigenschaft editierbar gemacht werden.
    Private m_StatusVolltext As StatusFulltext = StatusFulltext.NotIndexed
    ' Volltext-Indexstatus
    Private m_iParentDocRecordID As Integer
    ' RecID vom Vater, wenn Komponentendokument
    Private m_dtEinfuegeDatum As Date
    ' Datum wann das Dokument eingefügt wurde
    Private m_iWebAkteAbgeholtGesendetVonBenutzer As Integer
    ' WebAkte : Abgeholt von Benutzer 
    Friend _OrdnerID As New ChangingData(Of String)(DMSDocumentFolder.Empty)
    ' in welchem Ordner ist die DS
    Friend _AktennummerObject As New ChangingData(Of Aktennummer)

    Friend _RecordID As New ChangingData(Of Integer)(0)

    Private m_sRubrik As String = String.Empty
    ' Rubrik des Dokumentes
    Private m_sAbsender As String = String.Empty
    ' Absender/Empfänger des Dokumentes
    Private m_sSchlagwort As String = String.Empty
    ' Schlagwort des Dokumentes
    Private m_sBemerkung As String = String.Empty
    ' Bemerkung zum Dokument
    Private m_sSachbearbeiter As String = String.Empty
    ' Zuständiger Sachbearbeiter
    Private m_sDiktatzeichen As String = String.Empty
    ' Diktatzeichen des Dokumentes
    Friend _objDateinameOrg As New ChangingData(Of String)(String.Empty)
    ' Name der original Datei
    Friend _objDateiname As New ChangingData(Of String)(String.Empty)
    ' Name der Datei
    Friend _objDateinameDruck As New ChangingData(Of String)(String.Empty)
    ' Name des Druckmodels
    Private m_shQuelle As Short
    ' Dokumentquelle
    Friend _bSigniertObject As New ChangingData(Of Boolean)()
    ' Ist das Dokument signiert?
    Private m_iDDNr As Integer
    ' Nummer des Diktates
    Private m_iOrder As Integer
    ' Reihenfolge des Dokumentes
    Private m_sRA_EPostAbsAkte As String = String.Empty
    ' Absender Aktenzeichen
    Private m_sRA_EPostAbsName As String = String.Empty
    ' Absender Name
    Private m_sRA_EPostAbsSB As String = String.Empty
    ' Absender Sachbearbeiter
    Private m_sRA_EPostEmpfName As String = String.Empty
    ' Empfänger Sachbearbeiter
    Private m_sRA_EPostEmpfSB As String = String.Empty
    ' Empfänger Sachbearbeiter
    Private m_bEingangsstempel As Boolean
    ' Eingangsstempel
    Private m_dtEingangsdatum As Date?
    ' Eingangsdatum
    Private m_eEingangAusgangModus As EingangAusgangModi
    ' Eingangs- oder Ausgangsbriefpost
    Private m_eEmpfaengerArt As EmpfaengerArt
    ' Empfangsart
    Private m_eSourceModule As SourceModule
    ' Eingangsmodul: E-Post, beA, SelvoLio-Brief o.a. s. clsDMSDokument
    Private m_Ausgelagert As Auslagerungstyp
    ' Ausgelagert auf Disk/CD
    Private m_WebAkte As StatusWebAkte
    ' WebAkte-Status
    Private m_Deleted As Boolean
    ' Test, wenn im Cache die Daten schon in der Datenbank gelöscht wurden.
    Private _SendeStatus As EnumSendeStatus
    ''' <summary>
    ''' Source-dependent values keyed by name. WDM_XML holds the tagged XML behind the tagged
    ''' properties, and all of it is read and written through the default indexer.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly DataSourceDependentProperties As New Dictionary(Of String, String)()
    ' 
    ' Neu!: Verschluesselt und WebAkte (2.5.5)
    Private _DocumentEncryption As DocumentEncryption

    Public Shared _theTrace As clsTraceNet

    Friend Shared ReadOnly BenutzerAktenDummySB As String
    Private Const _BenutzerAktenDummySB_ As String = "____KEIN_SB____"

#End Region

#Region " Attribute Files "

    <Browsable(False)>
    Public Sub addAttributeFileTmp(ByVal sAttrFile As String, ByVal eType As DMSDocument.TAttributeFileType, Optional ByVal bAutoDelete As Boolean = False)
      Dim sOldFile As String = Nothing
      _theTrace.logInfo("eType: {0}, Autodelete: {1}, {2}", eType, bAutoDelete, sAttrFile.RANoNothing)
      ' The two collections are created together, and resetAttributeFileTmp drops them together.
      If _dicAttributeFileTmp Is Nothing Then
        _dicAttributeFileTmp = New Dictionary(Of DMSDocument.TAttributeFileType, String)
        _hashAttrFileAutoDelete = New HashSet(Of DMSDocument.TAttributeFileType)
      End If
      ' An empty path removes the entry first, deleting its file if it was marked for auto-delete.
      If String.IsNullOrEmpty(sAttrFile) Then
        removeAttrFileTmp(eType)
        _theTrace.logInfo("eType: {0}, entfernt", eType)
      End If
      ' A different path, compared case-insensitively, deletes the previous file only when it was
      ' marked for auto-delete. The same path in other casing keeps the file.
      If _dicAttributeFileTmp.ContainsKey(eType) Then
        sOldFile = _dicAttributeFileTmp(eType)
        If sOldFile.ToLower <> sAttrFile.RANoNothing.ToLower AndAlso _hashAttrFileAutoDelete.Contains(eType) Then
          Global.galvolin.common.out.General.FileSystem.KillFile(_dicAttributeFileTmp(eType), False)
          _hashAttrFileAutoDelete.Remove(eType)
        End If
        _dicAttributeFileTmp(eType) = sAttrFile
        _theTrace.logInfo("eType: {0}, {1} ersetzt durch {2}", eType, sOldFile.RANoNothing, sAttrFile.RANoNothing)
      Else
        _dicAttributeFileTmp.Add(eType, sAttrFile)
        _theTrace.logInfo("eType: {0}, Neu: {1}", eType, sAttrFile.RANoNothing)
      End If
      ' The auto-delete mark follows the latest call. Passing False clears a mark set earlier, and
      ' that file is then left on disk.
      If bAutoDelete Then
        If Not _hashAttrFileAutoDelete.Contains(eType) Then
          _hashAttrFileAutoDelete.Add(eType)
        End If
      ElseIf _hashAttrFileAutoDelete.Contains(eType) Then
        _hashAttrFileAutoDelete.Remove(eType)
      End If
    End Sub

    <Browsable(False)>
    Public Function getAttributeFileTmp(ByVal eType As DMSDocument.TAttributeFileType) As String
      Dim sResult As String = Nothing
      ' Nothing when no file of that type is registered.
      If _dicAttributeFileTmp?.ContainsKey(eType) Then
        sResult = _dicAttributeFileTmp(eType)
      End If
      _theTrace.logInfo("eType: {0}, Result: {1}", eType, sResult.RANoNothing)
      Return sResult
    End Function

    <Browsable(False)>
    Public Sub removeAttrFileTmp(ByVal eType As DMSDocument.TAttributeFileType)
      Try
        If _dicAttributeFileTmp?.ContainsKey(eType) Then
          ' If deleting the file throws, the error is only logged and the entry stays registered.
          Dim bAutoDelete As Boolean = _hashAttrFileAutoDelete.Contains(eType)
          If bAutoDelete Then
            Global.galvolin.common.out.General.FileSystem.KillFile(_dicAttributeFileTmp(eType), False)
            _hashAttrFileAutoDelete.Remove(eType)
          End If
          _theTrace.logInfo("eType: {0}, AttrFile: {1}, AutoDelete: {2}", eType, _dicAttributeFileTmp(eType).RANoNothing, bAutoDelete)
          _dicAttributeFileTmp.Remove(eType)
        End If
      Catch exc As Exception
        _theTrace.logErr(exc)
      End Try
    End Sub

    Public Sub removeAllAttributeFilesTmp()
      resetAttributeFileTmp()
    End Sub

    ''' <summary>
    ''' The source's dictionary and auto-delete set are shared here, not copied. Both instances see
    ''' every later add or remove. The copy flag makes onDisposeAttrFile only drop the references,
    ''' so deleting auto-delete files is left to the source.
    ''' </summary>
    Private Sub copyAttributeFileTmp(ByVal doc2copy As DMSDocumentFields)
      _dicAttributeFileTmp = doc2copy._dicAttributeFileTmp
      _hashAttrFileAutoDelete = doc2copy._hashAttrFileAutoDelete
      _bThisIsACopyInstance = True
    End Sub

    ''' <summary>
    ''' Deletes only the files marked for auto-delete, then drops both collections, so
    ''' getAttributeFileTmp returns Nothing afterwards.
    ''' </summary>
    Private Sub resetAttributeFileTmp()
      If _dicAttributeFileTmp IsNot Nothing Then
        For Each eType As DMSDocument.TAttributeFileType In _dicAttributeFileTmp.Keys
          If _hashAttrFileAutoDelete.Contains(eType) Then
            Global.galvolin.common.out.General.FileSystem.KillFile(_dicAttributeFileTmp(eType), False)
          End If
        Next
        _dicAttributeFileTmp.Clear()
        _hashAttrFileAutoDelete.Clear()
      End If
      _dicAttributeFileTmp = Nothing
      _hashAttrFileAutoDelete = Nothing
    End Sub

    ''' <summary>
    ''' A copy instance only detaches from the shared collections. Only the instance that owns them
    ''' deletes the files marked for auto-delete.
    ''' </summary>
    Protected Overridable Sub onDisposeAttrFile()
      If _bThisIsACopyInstance Then
        _bThisIsACopyInstance = False
        _dicAttributeFileTmp = Nothing
        _hashAttrFileAutoDelete = Nothing
        Return
      End If
      resetAttributeFileTmp()
    End Sub

#End Region

#Region "WDM_XML-Data"

    ''' <summary> enthält alle Informationen der Datei/Zeile aus der Zeile+Datei
    '''           </summary>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public Property WDMXMLSerialized As String
      Get
        Return Me(C_DSDP_WDM_XML)
      End Get
      Set(ByVal value As String)
        ' The setter appends value to the existing WDM_XML text instead of replacing it.
        Dim s = Me(C_DSDP_WDM_XML)
        s += value
        Me(C_DSDP_WDM_XML) = s
      End Set
    End Property

#End Region

#Region "Serialization"

    ''' <summary>
    ''' has only meaning for data that are not yet saved to a DB, 
    ''' as long as the real ID is 0
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore(), Browsable(False)>
    Friend Overridable Property PseudoRecordID() As String
      Get
        Return _PseudoRecordID
      End Get
      Set(ByVal value As String)
        _PseudoRecordID = value
      End Set
    End Property
    Dim _PseudoRecordID As String
    ''' <summary>
    ''' has only meaning for data that are not yet saved to a DB, 
    ''' as long as the real ID is 0
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore(), Browsable(False)>
    Friend Overridable Property PseudoParentDocRecordID() As String
      Get
        Return _PseudoParentDocRecordID
      End Get
      Set(ByVal value As String)
        _PseudoParentDocRecordID = value
      End Set
    End Property
    Dim _PseudoParentDocRecordID As String

#End Region

#Region " Entity Properties "

    <XmlIgnore()>
    Public Overridable Property IsDirty As Boolean
      Get
        Return _isDirty
      End Get

      Set(value As Boolean)
        If _isDirty <> value Then _isDirty = value
      End Set
    End Property

#End Region

#Region " DMSDocument Properties "

    ' used at Import between Systems
    Private Const C_WDM_XML_GUID As String = "RecordGuID"

    Public Property RecordGuid As Guid
      Get
        ' Reading has a side effect. If the tag is missing or not a valid GUID, a new one is
        ' generated and written into WDM_XML through the indexer, which can set IsDirty. A stored
        ' Guid.Empty parses and stays empty.
        Dim xGuid = CType(
            taggedAppStringValue(C_WDM_XML_GUID),
            String)
        If Not Guid.TryParse(xGuid, RecordGuid) Then
          RecordGuid = Guid.NewGuid
          taggedAppStringValue(C_WDM_XML_GUID) = RecordGuid.ToString
        End If
        Return RecordGuid
      End Get
      Set(ByVal value As Guid)
        taggedAppStringValue(C_WDM_XML_GUID) = value.ToString
      End Set
    End Property

    ''' <summary>
    ''' used at Import between Systems
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ParentRecordGuid() As Guid

    ''' <summary>
    ''' Die Akte die das Dokument enthält.
    ''' </summary>
    ''' <value>Contains only the "short" path! So us GetBasePool to add
    ''' either the general or the archivepool-serverpath</value>
    <XmlIgnore()>
    Public Overridable Property Akte As Aktennummer
      Get
        Return _AktennummerObject.Value
      End Get
      Set(ByVal value As Aktennummer)
        ' A change from or to Nothing always counts. Otherwise only Akte and PoolPath are
        ' compared, so other differences in the new object are not taken over.
        If value Is Nothing And _AktennummerObject.Value IsNot Nothing Then
          _AktennummerObject.Value = value
          IsDirty = True

        ElseIf value IsNot Nothing And _AktennummerObject.Value Is Nothing Then
          _AktennummerObject.Value = value
          IsDirty = True

        ElseIf _AktennummerObject.Value.Akte <> value.Akte OrElse _AktennummerObject.Value.PoolPath <> value.PoolPath Then
          ' Both are diferrent
          _AktennummerObject.Value = value
          IsDirty = True
        End If
        ' OnAkteChanged runs whenever the instance is dirty after the assignment. That includes
        ' the case where another property made it dirty and the file number did not change.
        If Me.IsDirty Then
          OnAkteChanged()
        End If
      End Set
    End Property

    Public Overridable Property Aktennummer As String
      Get
        Return Akte.Akte
      End Get
      Set(ByVal value As String)
        ' A new Aktennummer is always assigned through Akte, so the Akte setter's comparison and
        ' OnAkteChanged apply.
        If Akte Is Nothing Then
          Akte = New Aktennummer(value)
          IsDirty = True
        ElseIf Not String.Equals(Akte.Akte, value) Then
          Akte = New Aktennummer(value)
          IsDirty = True
        End If
      End Set
    End Property

    <Obsolete("Stattdessen PoolPath verwenden")>
    Public Overridable Property Datenpool As String
      Get
        Return Main.GetShortPool(Akte.PoolPath)
      End Get
      Set(ByVal value As String)
        Dim sValue = Main.GetPoolPathFromShort(value)
        If Akte.PoolPath <> sValue Then
          ' Changed in place as well, so OnAkteChanged is not raised here either.
          Akte.PoolPath = Main.GetPoolPathFromShort(value)
          IsDirty = True
        End If
      End Set
    End Property

    <XmlIgnore()>
    Public Overridable Property PoolPath As String
      Get
        Return Akte.PoolPath
      End Get
      Set(ByVal value As String)
        ' The path is normalised: one trailing separator is removed and the text is lower-cased.
        ' For example, "C:\Daten\Pool\" is stored as "c:\daten\pool", so paths that differ only by
        ' case or a trailing separator compare equal.
        If Not String.IsNullOrEmpty(value) AndAlso value.EndsWith(IO.Path.DirectorySeparatorChar) Then
          value = value.Substring(0, value.Length - 1)
        End If
        value = value.ToLower()
        If Akte Is Nothing Then
          Akte = New Aktennummer()
          Akte.PoolPath = value
          IsDirty = True
        ElseIf Not String.Equals(Akte.PoolPath, value) Then
          ' The existing Aktennummer is changed in place, not through the Akte setter, so
          ' OnAkteChanged is not raised for a pool change.
          Akte.PoolPath = value
          IsDirty = True
        End If
      End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)>
    Public Overridable Property RelativePoolPath As String
      Get
        Return Main.GetShortPool(Akte.PoolPath).TrimStart
      End Get
      Set(ByVal value As String)
        ' The short form is converted to a full pool path and set through PoolPath, so the same
        ' normalisation applies.
        PoolPath() = Main.GetPoolPathFromShort(value)
      End Set
    End Property

    Public Overridable Property Benutzer As Short
      Get
        Return m_shBenutzer
      End Get
      Set(ByVal Value As Short)
        If m_shBenutzer <> Value Then
          m_shBenutzer = Value
          IsDirty = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' With no stored date, every read returns the current time, so two reads can differ. Reset
    ''' leaves the date unset.
    ''' </summary>
    Public Overridable Property Dokumentdatum As Date
      Get
        If m_dtDokumentdatum.HasValue Then
          Return m_dtDokumentdatum.Value
        Else
          Return Date.Now()
        End If
      End Get
      Set(ByVal Value As Date)
        If (Not m_dtDokumentdatum.HasValue) OrElse m_dtDokumentdatum.Value <> Value Then
          m_dtDokumentdatum = Value
          If Value.TimeOfDay.TotalSeconds = 0 Then
            Value.TimeOfDay.Add(New TimeSpan(12, 0, 0))
          End If
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property Geaendert As Date
      Get
        Return m_dtGeaendert
      End Get
      Set(ByVal Value As Date)
        If m_dtGeaendert <> Value Then
          m_dtGeaendert = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property BenPostfach As Short
      Get
        Return _BenPostfach.Value
      End Get
      Set(Value As Short)
        If _BenPostfach.Value <> Value Then
          _BenPostfach.Value = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property DocumentOwner As Short
      Get
        Return Me._DiktatzeichenDocumentOwner
      End Get
      Set(value As Short)
        If Not Me._DiktatzeichenDocumentOwner.Equals(value) Then
          Me._DiktatzeichenDocumentOwner = value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property HatUnerledigteVerfugungen As Boolean
      Get
        Return _HatUnerledigteVerfugungenObject.Value
      End Get
      Set(ByVal Value As Boolean)
        If _HatUnerledigteVerfugungenObject.Value <> Value Then
          _HatUnerledigteVerfugungenObject.Value = Value
          IsDirty = True
        End If
      End Set
    End Property

    Friend Overridable Property FulltextStatus As StatusFulltext
      Get
        Return m_StatusVolltext
      End Get
      Set(ByVal Value As StatusFulltext)
        If m_StatusVolltext <> Value Then
          m_StatusVolltext = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property ParentDocRecordID As Integer
      Get
        Return m_iParentDocRecordID
      End Get
      Set(ByVal Value As Integer)
        If m_iParentDocRecordID <> Value Then
          m_iParentDocRecordID = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property EinfuegeDatum As Date
      Get
        Return m_dtEinfuegeDatum
      End Get
      Set(ByVal Value As Date)
        If m_dtEinfuegeDatum <> Value Then
          m_dtEinfuegeDatum = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property WebAkteAbgeholtGesendetVonBenutzer As Integer
      Get
        Return m_iWebAkteAbgeholtGesendetVonBenutzer
      End Get
      Set(ByVal Value As Integer)
        If m_iWebAkteAbgeholtGesendetVonBenutzer <> Value Then
          m_iWebAkteAbgeholtGesendetVonBenutzer = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property OrdnerID As String
      Get
        Return _OrdnerID.Value.RANoNothing
      End Get
      Set(ByVal value As String)
        ' Invalid folder IDs are replaced by DMSDocumentFolder.Empty before comparing.
        If Not DMSDocumentFolder.IsIDValid(value) Then _
           value = DMSDocumentFolder.Empty

        If _OrdnerID.Value Is Nothing OrElse Not _OrdnerID.Value.Equals(value) Then
          _OrdnerID.Value = value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property RecordID As Integer
      Get
        Return _RecordID.Value
      End Get
      Set(ByVal value As Integer)
        ' Setting 0 treats the record as unsaved. The GUID is cleared, and resetRelatedProperties
        ' drops the links, collections, the deleted flag and the "Status" value.
        If _RecordID.Value <> value Then
          _RecordID.Value = value
          If value = 0 Then
            Me.RecordGuid = Guid.Empty
            resetRelatedProperties()
          End If
          IsDirty = True
        End If
      End Set
    End Property

    Protected Overridable Sub resetRelatedProperties()
      _RecordID.Initialize(0)
      ParentDocRecordID = 0
      Me.PseudoParentDocRecordID = String.Empty
      Me.RecordGuid = Guid.Empty

      _BenPostfach.Initialize(-1)
      _HatUnerledigteVerfugungenObject.Initialize(False)
      ParentDocRecordID = 0
      _RecordID.Initialize(0)
      _ChildLinks = Nothing
      _ParentLink = 0
      BenPostfach = -1
      VerfuegungCollection = Nothing
      NotizenCollection = Nothing
      Me.Deleted = False
      ' Zero removes the "Status" key rather than storing "0".
      Me.DataSourceDependentProperty_Long("Status") = 0

    End Sub

    Public Overridable Property Rubrik As String
      Get
        Return m_sRubrik
      End Get
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        ' A Nothing value is stored as an empty string, and the text goes through GetLeftOf with
        ' vbTab, as in the other single-line text fields. Bemerkung handles tabs differently.
        If m_sRubrik.Equals(GetLeftOf(Value, vbTab)) = False Then
          m_sRubrik = GetLeftOf(Value, vbTab)
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property AbsenderEmpfaenger As String
      Get
        Return m_sAbsender
      End Get
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        If m_sAbsender.Equals(GetLeftOf(Value, vbTab)) = False Then
          m_sAbsender = GetLeftOf(Value, vbTab)
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property Schlagwort As String
      Get
        Return m_sSchlagwort
      End Get
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        If m_sSchlagwort.Equals(GetLeftOf(Value, vbTab)) = False Then
          m_sSchlagwort = GetLeftOf(Value, vbTab)
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property Bemerkung As String
      Get
        Return m_sBemerkung
      End Get
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        ' Every tab is removed and the text around it kept; for example, "a<Tab>b" becomes "ab".
        If m_sBemerkung.Equals(Value.Replace(vbTab, String.Empty)) = False Then
          m_sBemerkung = Value.Replace(vbTab, String.Empty)
          IsDirty = True
        End If
      End Set
    End Property

    <XmlIgnore()>
    Public Overridable Property Sachbearbeiter As String
      Get
        ' For a user file the stored clerk is hidden and the dummy is returned. Akte must not be
        ' Nothing here.
        If Akte.IstBenutzerAkte Then
          Return BenutzerAktenDummySB
        End If
        Return m_sSachbearbeiter
      End Get
      Set(value As String)
        If value Is Nothing Then value = String.Empty
        If m_sSachbearbeiter.Equals(GetLeftOf(value, vbTab)) = False Then
          m_sSachbearbeiter = GetLeftOf(value, vbTab)
          IsDirty = True
        End If
      End Set
    End Property

    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overridable Property SB As String
      Get
        ' The internal dummy is turned into the textual marker for serialization, and an empty
        ' clerk becomes Nothing.
        If Sachbearbeiter.Equals(BenutzerAktenDummySB) Then
          Return _BenutzerAktenDummySB_
        End If
        Return NullIfEmpty(Sachbearbeiter)
      End Get
      Set(value As String)

        ' The textual marker is turned back into the internal dummy instead of being stored as a
        ' clerk code.
        If value.Equals(_BenutzerAktenDummySB_) Then
          Sachbearbeiter = BenutzerAktenDummySB
          Return
        End If

        If Not Sachbearbeiter.Equals(value) Then
          Sachbearbeiter = value
          IsDirty = True
        End If
      End Set
    End Property

    Protected Function NullIfEmpty(value As String) As String
      If String.IsNullOrEmpty(value) Then value = Nothing
      Return value
    End Function

    Public Overridable Property Diktatzeichen As String
      Get
        Return m_sDiktatzeichen
      End Get
      Set(ByVal Value As String)
        Value = GetLeftOf(RANoNothing(Value), vbTab)
        If m_sDiktatzeichen.Equals(Value) = False Then
          m_sDiktatzeichen = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property DateinameOrg As String
      <DebuggerStepThrough()>
      Get
        Return _objDateinameOrg.Value
      End Get
      <DebuggerStepThrough()>
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        Dim sTmp = GetLeftOf(Value, vbTab).Trim
        ' Compared case-insensitively, so a change only in casing is ignored and does not set
        ' IsDirty. New names go through FilenameProperCase.
        If Not String.Equals(Me._objDateinameOrg.Value, sTmp, StringComparison.InvariantCultureIgnoreCase) Then
          ' If FilenameProperCase throws, the error is only traced, and the old name and dirty
          ' state stay.
          Try
            Me._objDateinameOrg.Value = CStr(sTmp).FilenameProperCase()
            IsDirty = True
          Catch exc As Exception
            clsDebug().Trace("DMSDocumentFileds.DateinameOrg", $"Dateiname: {Value}, LZF: {exc.ToString}")
          End Try
        End If
      End Set
    End Property

    Public Overridable Property Dateiname() As String
      <DebuggerStepThrough()>
      Get
        Return _objDateiname.Value
      End Get
      <DebuggerStepThrough()>
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        Dim sTmp = GetLeftOf(Value, vbTab).Trim
        If Not String.Equals(Me._objDateiname.Value, sTmp, StringComparison.InvariantCultureIgnoreCase) Then
          Me._objDateiname.Value = CStr(sTmp).FilenameProperCase()
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property DateinameDruck() As String
      <DebuggerStepThrough()>
      Get
        Return _objDateinameDruck.Value
      End Get
      <DebuggerStepThrough()>
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        Dim sTmp = GetLeftOf(Value, vbTab).Trim
        If Not String.Equals(Me._objDateinameDruck.Value, sTmp, StringComparison.InvariantCultureIgnoreCase) Then
          Me._objDateinameDruck.Value = CStr(sTmp).FilenameProperCase()
          IsDirty = True
        End If
      End Set
    End Property

    <XmlIgnore()>
    Public Overridable Property Quelle As EnumQuelle
      Get
        Return CType(m_shQuelle, EnumQuelle)
      End Get
      Set(ByVal Value As EnumQuelle)
        ' Internal sources are stored unchanged and always set IsDirty. Any other value is stored
        ' as its absolute value, so -21 becomes 21.
        If DataSources.CAktenChangeInfo.isInternalQuelle(Value) Then
          Me.m_shQuelle = Value
          Me.IsDirty = True
        ElseIf Me.m_shQuelle <> Math.Abs(CShort(Value)) Then
          Me.m_shQuelle = Math.Abs(CShort(Value))
          Me.IsDirty = True
        End If
      End Set
    End Property

    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overridable Property SerQuelle As Short
      Get
        Return m_shQuelle
      End Get
      Set(ByVal Value As Short)
        ' Same rule as Quelle, for the serialized short value.
        If DataSources.CAktenChangeInfo.isInternalQuelle(Value) Then
          Me.m_shQuelle = Value
          Me.IsDirty = True
        ElseIf Me.m_shQuelle <> Math.Abs(Value) Then
          Me.m_shQuelle = Math.Abs(Value)
          Me.IsDirty = True
        End If
      End Set
    End Property

    <XmlIgnore()>
    Public ReadOnly Property DefaultQuelle4Attachment As EnumQuelle
      Get
        Dim tmp = Quelle
        ' VB Select Case does not fall through. Only RAE_Post maps to RAE_Post_Anlage; the e-mail
        ' and beA sources keep their own value.
        Select Case Quelle
          Case EnumQuelle.EMail_oder_EMailAnlage
          Case EnumQuelle.Eingang_beA
          Case EnumQuelle.Eingang_beA_KSW
          Case EnumQuelle.RAE_Post
            tmp = EnumQuelle.RAE_Post_Anlage
          Case Else

        End Select
        Return tmp
      End Get
    End Property

    Public Overridable Property Signiert As Boolean
      Get
        Return _bSigniertObject.Value
      End Get
      Set(ByVal Value As Boolean)
        If _bSigniertObject.Value <> Value Then
          _bSigniertObject.Value = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property DDNr() As Integer
      Get
        Return m_iDDNr
      End Get
      Set(ByVal Value As Integer)
        If m_iDDNr <> Value Then
          m_iDDNr = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property Order() As Integer
      Get
        Return m_iOrder
      End Get
      Set(ByVal Value As Integer)
        If m_iOrder <> Value Then
          m_iOrder = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property RA_EPostAbsAkte() As String
      Get
        Return m_sRA_EPostAbsAkte
      End Get
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        If m_sRA_EPostAbsAkte.Equals(GetLeftOf(Value, vbTab)) = False Then
          m_sRA_EPostAbsAkte = GetLeftOf(Value, vbTab)
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property RA_EPostAbsName() As String
      Get
        Return m_sRA_EPostAbsName
      End Get
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        If m_sRA_EPostAbsName.Equals(GetLeftOf(Value, vbTab)) = False Then
          m_sRA_EPostAbsName = GetLeftOf(Value, vbTab)
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property RA_EPostAbsSB() As String
      Get
        Return m_sRA_EPostAbsSB
      End Get
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        If m_sRA_EPostAbsSB.Equals(GetLeftOf(Value, vbTab)) = False Then
          m_sRA_EPostAbsSB = GetLeftOf(Value, vbTab)
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property RA_EPostEmpfName() As String
      Get
        Return m_sRA_EPostEmpfName
      End Get
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        If m_sRA_EPostEmpfName.Equals(GetLeftOf(Value, vbTab)) = False Then
          m_sRA_EPostEmpfName = GetLeftOf(Value, vbTab)
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property RA_EPostEmpfSB() As String
      Get
        Return m_sRA_EPostEmpfSB
      End Get
      Set(ByVal Value As String)
        If Value Is Nothing Then Value = String.Empty
        If m_sRA_EPostEmpfSB.Equals(GetLeftOf(Value, vbTab)) = False Then
          m_sRA_EPostEmpfSB = GetLeftOf(Value, vbTab)
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property Eingangsstempel() As Boolean
      Get
        Return m_bEingangsstempel
      End Get
      Set(ByVal Value As Boolean)
        If m_bEingangsstempel <> Value Then
          m_bEingangsstempel = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property Eingangsdatum() As Date?
      Get
        Return m_dtEingangsdatum
      End Get
      Set(ByVal Value As Date?)
        If (Not m_dtEingangsdatum.HasValue) OrElse m_dtEingangsdatum.Value <> Value Then
          m_dtEingangsdatum = Value
          IsDirty = True
        End If
      End Set
    End Property

    <XmlIgnore()>
    Public Overridable Property EingangAusgangModus As EingangAusgangModi
      Get
        Return m_eEingangAusgangModus
      End Get
      Set(ByVal value As EingangAusgangModi)
        If m_eEingangAusgangModus <> value Then
          m_eEingangAusgangModus = value
          IsDirty = True
        End If
      End Set
    End Property

    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overridable Property SerEingangAusgangModus As Integer
      Get
        Return CInt(EingangAusgangModus)
      End Get
      Set(ByVal Value As Integer)
        EingangAusgangModus = CType(Value, EingangAusgangModi)
      End Set
    End Property

    <XmlIgnore()>
    Public Overridable Property EmpfaengerArt As EmpfaengerArt
      Get
        Return m_eEmpfaengerArt
      End Get
      Set(ByVal value As EmpfaengerArt)
        If m_eEmpfaengerArt <> value Then
          m_eEmpfaengerArt = value
          IsDirty = True
        End If
      End Set
    End Property

    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overridable Property SerEmpfaengerArt As Integer
      Get
        Return CInt(EmpfaengerArt)
      End Get
      Set(ByVal Value As Integer)
        EmpfaengerArt = CType(Value, EmpfaengerArt)
      End Set
    End Property

    <XmlIgnore()>
    Public Overridable Property SourceModule As SourceModule
      Get
        Return Me.m_eSourceModule
      End Get
      Set(value As SourceModule)
        If Me.m_eSourceModule <> value Then
          Me.m_eSourceModule = value
          Me.IsDirty = True
        End If
      End Set
    End Property

    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overridable Property SerSourceModule As Integer
      Get
        Return CInt(Me.SourceModule)
      End Get
      Set(value As Integer)
        Me.SourceModule = CType(value, SourceModule)
      End Set
    End Property

    <XmlIgnore()>
    <Obsolete("Stattdessen, bitte die Eigenschaft Encryption nutzen.")>
    Public Overridable Property Verschluesselt() As Boolean
      Get
        ' Decrypted counts as not encrypted. The setter can only produce Encrypted or
        ' NotEncrypted, and it always sets IsDirty.
        Return _DocumentEncryption = DocumentEncryption.Encrypted
      End Get
      Friend Set(ByVal value As Boolean)
        If value Then
          _DocumentEncryption = DocumentEncryption.Encrypted
        Else
          _DocumentEncryption = DocumentEncryption.NotEncrypted
        End If
        IsDirty = True
      End Set
    End Property

    Public Overridable Property Ausgelagert() As Auslagerungstyp
      Get
        Return m_Ausgelagert
      End Get
      Set(ByVal Value As Auslagerungstyp)
        If m_Ausgelagert <> Value Then
          m_Ausgelagert = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property WebAkte As StatusWebAkte
      Get
        Return m_WebAkte
      End Get
      Set(ByVal Value As StatusWebAkte)
        If m_WebAkte <> Value Then
          m_WebAkte = Value
          IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property Deleted As Boolean
      Get
        Return m_Deleted
      End Get
      Set(ByVal value As Boolean)
        If m_Deleted <> value Then
          m_Deleted = value
          Me.IsDirty = True
        End If
      End Set
    End Property

    <Obsolete("wird noch nicht verwendet")>
    <XmlIgnore()>
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overridable Property GesendetAls_EMail() As Boolean
      Get
        Return Me._SendeStatus.Contains(EnumSendeStatus.GesendetAls_EMail)
      End Get
      Set(value As Boolean)
        ' Each sending channel is one bit of _SendeStatus. These setters set IsDirty even when the
        ' bit does not change.
        If value Then
          Me._SendeStatus = Me._SendeStatus Or EnumSendeStatus.GesendetAls_EMail
        Else
          Me._SendeStatus = Me._SendeStatus And Not EnumSendeStatus.GesendetAls_EMail
        End If

        Me.IsDirty = True
      End Set
    End Property

    <Obsolete("Wird noch nicht verwendet")>
    <XmlIgnore()>
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overridable Property GesendetAls_Fax() As Boolean
      Get
        Return Me._SendeStatus.Contains(EnumSendeStatus.GesendetAls_Fax)
      End Get
      Set(value As Boolean)
        If value Then
          Me._SendeStatus = Me._SendeStatus Or EnumSendeStatus.GesendetAls_Fax
        Else
          Me._SendeStatus = Me._SendeStatus And Not EnumSendeStatus.GesendetAls_Fax
        End If
        Me.IsDirty = True
      End Set
    End Property

    <Obsolete("Wird nicht mehr verwendet")>
    <XmlIgnore()>
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overridable Property GesendetAn_GBK() As Boolean
      Get
        Return Me._SendeStatus.Contains(EnumSendeStatus.GesendetAn_GBK)
      End Get
      Set(value As Boolean)
        If value Then
          Me._SendeStatus = Me._SendeStatus Or EnumSendeStatus.GesendetAn_GBK
        Else
          Me._SendeStatus = Me._SendeStatus And Not EnumSendeStatus.GesendetAn_GBK
        End If
        Me.IsDirty = True
      End Set
    End Property

    <Obsolete("Das ist nur ein Status, KEIN Befehl!. Verwende stattdessen SendenAls_SofortNachricht, wenn das Dokument als Sofortnachricht gesendet werden soll.")>
    Public Overridable Property GesendetAls_SofortNachricht() As Boolean
      Get
        Return Me._SendeStatus.Contains(EnumSendeStatus.GesendetAls_Sofortnachricht)
      End Get
      Set(value As Boolean)
        If value Then
          Me._SendeStatus = Me._SendeStatus Or EnumSendeStatus.GesendetAls_Sofortnachricht
        Else
          Me._SendeStatus = Me._SendeStatus And Not EnumSendeStatus.GesendetAls_Sofortnachricht
        End If
        Me.IsDirty = True
      End Set
    End Property

    ''' <summary>
    ''' This is the request to send. Unlike the status flags, it does not set IsDirty and is not
    ''' XML-serialized.
    ''' </summary>
    <XmlIgnore()> Public Overridable Property SendenAls_SofortNachricht As Boolean
      Get
        Return _bSendenAlsSofortNachricht
      End Get
      Set(value As Boolean)
        _bSendenAlsSofortNachricht = value
      End Set
    End Property
    Dim _bSendenAlsSofortNachricht As Boolean = False

    Public Overridable Property GesendetAn_beA() As Boolean
      Get
        Return Me._SendeStatus.Contains(EnumSendeStatus.GesendetAn_beA)
      End Get
      Set(value As Boolean)
        If value Then
          Me._SendeStatus = Me._SendeStatus Or EnumSendeStatus.GesendetAn_beA
        Else
          Me._SendeStatus = Me._SendeStatus And Not EnumSendeStatus.GesendetAn_beA
        End If
        Me.IsDirty = True
      End Set
    End Property

    Friend Overridable ReadOnly Property SofortnachrichtSender() As String
      Get
        Dim tmp As String
        ' Telephone notes and e-messages are named by their source. Otherwise the Postfach module
        ' uses the configured text, and every other module gives "E-Akte".
        Select Case Me.Quelle
          Case EnumQuelle.TelefonNotiz : tmp = "Telefonnotiz"
          Case EnumQuelle.Memo_ENachricht : tmp = "E-Nachricht"
          Case Else
            Select Case Me.SourceModule
              Case SourceModule.Postfach
                tmp = Main.Settings.EPostfach_Text
              Case Else
                tmp = "E-Akte"
            End Select
        End Select
        Return tmp
      End Get
    End Property

    Public ReadOnly Property IsQuelleDDOrText As Boolean
      Get
        Dim q = GetDMSMode(Quelle)
        Return q.Contains(DMSModes.DocAndPreview) _
              Or q.Contains(DMSModes.TextViewKTV) _
              Or q.Contains(DMSModes.TextViewWordTV)
      End Get
    End Property

    Public Overridable Property Encryption As DocumentEncryption
      Get
        Return Me._DocumentEncryption
      End Get
      Set(value As DocumentEncryption)
        If Me._DocumentEncryption <> value Then
          Me._DocumentEncryption = value
          Me.IsDirty = True
        End If
      End Set
    End Property

    Public Overridable Property ParentLink() As Integer
      Get
        Return _ParentLink
      End Get
      Set(ByVal value As Integer)
        If _ParentLink <> value Then
          _ParentLink = value
          IsDirty = True
        End If
      End Set
    End Property
    Dim _ParentLink As Integer

    Public Overridable Property ChildLinks() As Integer()
      Get
        Return _ChildLinks
      End Get
      Set(ByVal value As Integer())
        ' The array reference is stored as given and IsDirty is always set. Copy clones the array
        ' before assigning it.
        _ChildLinks = value
        IsDirty = True
      End Set
    End Property
    Dim _ChildLinks() As Integer ' Id of Child, if it has more than one child document at all

    <XmlIgnore()>
    <Obsolete("BearbeitungStatus verwenden")>
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overridable Property DokumentBearbeitungStatus As DokumentBearbeitungStati
      Get
        Return CType(BearbeitungStatus, DokumentBearbeitungStati)
      End Get
      Set(value As DokumentBearbeitungStati)
        BearbeitungStatus = value
      End Set
    End Property

    Public Property BearbeitungStatus As Integer
      Get
        Return _DokumentBearbeitungStatus.Value
      End Get
      Set(value As Integer)
        If _DokumentBearbeitungStatus.Value <> value Then
          _DokumentBearbeitungStatus.Value = value
          IsDirty = True
        End If
      End Set
    End Property
    Friend _DokumentBearbeitungStatus As New ChangingData(Of Integer)()

    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Property SerDokumentBearbeitungStatus() As Integer
      Get
        Return BearbeitungStatus
      End Get
      Set(value As Integer)
        ' CShort narrows the value, so values outside -32768..32767 throw an OverflowException.
        BearbeitungStatus() = CShort(value)
      End Set
    End Property

    ''' <summary>
    ''' Fremdsystemkopplung-Schnittstelle
    ''' funktioniert nicht im Mehrbenutzerbetrieb, wäre aber für Einbenutzerbetrieb gut...
    ''' </summary>
    Public Overridable Property ForeignKey As String
      Get
        Return _ForeignKey
      End Get
      Set(value As String)
        _ForeignKey = value
      End Set
    End Property
    Dim _ForeignKey As String


    Public Overridable Property DKSVonAn() As String
      Get
        Return DKSVonAnObject.TheValue
      End Get
      Set(ByVal value As String)
        ' Compared on the storing form, so inputs that store identically do not set IsDirty.
        Dim newVal As New CDKSVonAnValue(value)

        If Not Me.DKSVonAnObject.TheStoringValue.Equals(newVal.TheStoringValue) Then
          Me.DKSVonAnObject.TheValue = value
          Me.IsDirty = True
        End If
      End Set
    End Property

    <XmlIgnore()>
    <Browsable(False)>
    Public Overridable Property DKSVonAnObject() As CDKSVonAnValue
      Get
        Return _theDKSVonAnObject
      End Get
      Set(ByVal value As CDKSVonAnValue)
        If Not Me._theDKSVonAnObject.TheStoringValue.Equals(value.TheStoringValue) Then
          ' Copies into the existing object instead of replacing the reference.
          Me._theDKSVonAnObject.setValue(value)
          Me.IsDirty = True
        End If
      End Set
    End Property
    Private _theDKSVonAnObject As New CDKSVonAnValue

    Public Overridable Property EPKTag() As String
      Get
        Return _sEPKTagKey
      End Get
      Set(ByVal Value As String)
        Dim sNew As String = String.Empty
        ' Nothing or empty is stored as an empty string. Anything else is normalised by
        ' makeValidEPKTagKey before comparing.
        If Not String.IsNullOrEmpty(Value) Then sNew = EPKTagDefinition.makeValidEPKTagKey(Value)

        If sNew.Equals(_sEPKTagKey) = False Then
          _sEPKTagKey = sNew
          IsDirty = True
        End If
      End Set
    End Property
    Dim _sEPKTagKey As String

    <XmlIgnore()>
    Public Overridable Property NotizenCollection() As IEnumerable(Of DMSDocumentNotizFields)
      Get
        Return _NotizenCollection
      End Get
      Set(value As IEnumerable(Of DMSDocumentNotizFields))
        ' Setting the notes marks the instance dirty; setting VerfuegungCollection below does not.
        _NotizenCollection = value
        IsDirty = True
      End Set
    End Property
    Dim _NotizenCollection As IEnumerable(Of DMSDocumentNotizFields)

    <XmlIgnore()>
    Public Overridable Property VerfuegungCollection() As IEnumerable(Of DMSDocumentVefuegungFields)
      Get
        Return _VerfuegungCollection
      End Get
      Set(value As IEnumerable(Of DMSDocumentVefuegungFields))
        _VerfuegungCollection = value
      End Set
    End Property
    Dim _VerfuegungCollection As IEnumerable(Of DMSDocumentVefuegungFields)

    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <XmlArrayItem()>
    Public Overridable Property SerNotizenCollection() As DMSDocumentNotizFields()
      Get
        ' The collection is materialised as an array because XmlSerializer cannot write an
        ' IEnumerable property. Nothing stays Nothing.
        Return If(NotizenCollection IsNot Nothing, NotizenCollection.ToArray, Nothing)
      End Get
      Set(value As DMSDocumentNotizFields())
        NotizenCollection = value
      End Set
    End Property
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <XmlArrayItem()>
    Public Overridable Property SerVerfuegungCollection() As DMSDocumentVefuegungFields()
      Get
        Return If(VerfuegungCollection IsNot Nothing, VerfuegungCollection.ToArray, Nothing)
      End Get
      Set(value As DMSDocumentVefuegungFields())
        VerfuegungCollection = value
      End Set
    End Property

#End Region

#Region " Construction "

    ''' <summary>
    ''' Public Event, um weiteres Cache-Handling in den Properties zu enablen (z.B. für HasUnerledigteVer... etc.)
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ComparingData As EventHandler(Of ComparingDataEventArgs)

    ''' <summary>
    ''' Reset reads the current user from RARuntime, so the runtime must be initialised before any
    ''' instance is created.
    ''' </summary>
    Public Sub New()
      Reset()
    End Sub

    Public Sub New(ByVal C As DMSDocumentFields)
      Me.New()
      Copy(C)
    End Sub

    ''' <summary>
    ''' Restores the defaults: a fresh RecordGuid, the current user as creator and owner, and that
    ''' user's dictation mark.
    ''' </summary>
    Public Overridable Sub Reset()
      _RecordID.Initialize(0)
      Me.PseudoRecordID = String.Empty
      Me.PseudoParentDocRecordID = String.Empty
      Me.RecordGuid = Guid.NewGuid
      Me.ParentRecordGuid = Guid.Empty

      m_shBenutzer = CShort(RARuntime.Instance.RABenutzer.lNummer)
      m_shStatus = CShort(0)
      m_dtDokumentdatum = Nothing
      m_dtGeaendert = Date.Now()
      m_dtEinfuegeDatum = Date.Now()
      m_dtEingangsdatum = Nothing
      _BenPostfach.Initialize(-1)
      _HatUnerledigteVerfugungenObject.Initialize(False)
      m_iParentDocRecordID = 0
      m_iWebAkteAbgeholtGesendetVonBenutzer = 0
      _OrdnerID.Initialize(DMSDocumentFolder.Empty)
      _AktennummerObject.Initialize(New Aktennummer())
      m_sRubrik = String.Empty
      m_sAbsender = String.Empty
      m_sSchlagwort = String.Empty
      m_sBemerkung = String.Empty
      m_sSachbearbeiter = String.Empty
      m_sDiktatzeichen = RARuntime.Instance.RABenutzer.sDiktatzeichen.RANoNothing
      _DiktatzeichenDocumentOwner = m_shBenutzer
      _objDateinameOrg.Initialize(String.Empty)
      _objDateiname.Initialize(String.Empty)
      _objDateinameDruck.Initialize(String.Empty)
      m_shQuelle = 0
      _bSigniertObject.Initialize(False)
      m_iDDNr = 0
      m_iOrder = 0
      m_sRA_EPostAbsAkte = String.Empty
      m_sRA_EPostAbsName = String.Empty
      m_sRA_EPostAbsSB = String.Empty
      m_sRA_EPostEmpfName = String.Empty
      m_sRA_EPostEmpfSB = String.Empty
      m_bEingangsstempel = False
      m_eEingangAusgangModus = CType(EingangAusgangModi.WiedervorlageAbAtDokumentdatum, EingangAusgangModi)
      m_eEmpfaengerArt = CType(EmpfaengerArt.Sachbearbeiter, EmpfaengerArt)
      m_eSourceModule = CType(SourceModule.NotSet, SourceModule)
      _DocumentEncryption = DocumentEncryption.NotEncrypted
      m_Ausgelagert = Auslagerungstyp.Keine
      m_WebAkte = StatusWebAkte.Keine
      _SendeStatus = EnumSendeStatus.Keine
      If (DataSourceDependentProperties IsNot Nothing) Then
        Me.DataSourceDependentProperties.Clear()
      End If
      m_StatusVolltext = StatusFulltext.NotIndexed

      Me._ChildLinks = Nothing
      Me._ParentLink = 0
      Me.ForeignKey = Nothing
      Me.m_Deleted = False
      Me._DokumentBearbeitungStatus.Initialize(0)
      Me.DKSVonAnObject.reset()
      Me._sEPKTagKey = String.Empty

      Me._NotizenCollection = Nothing
      Me._VerfuegungCollection = Nothing
      Me._eAkteDocumentWF = Nothing
      Me._IsContainerOfSignedDocs.Initialize(False)
      ' Deletes the temp files marked for auto-delete. On a copy instance these are the
      ' collections shared with its source.
      resetAttributeFileTmp()
      VertrauenstellungCoUserIds = Nothing
      HasVertrauensStellung = False
      _hasVertrauensStellungObject.Initialize(False)
      _VertrauenstellungCoUserIdsObject.Initialize()

      ' Cleared last because some assignments above go through setters or the indexer, and those
      ' set IsDirty.
      IsDirty = False
    End Sub

    ''' <summary>
    ''' Values are copied through the public setters, which set IsDirty along the way. The last
    ''' assignment replaces it with the source's IsDirty, so the copy reports the source's dirty
    ''' state. BeforeCopy and AfterCopy are called on the source, with this instance as destination.
    ''' </summary>
    Public Overridable Sub Copy(ByVal C As DMSDocumentFields)
      If C Is Nothing Then Exit Sub
      With C
        C.BeforeCopy(Me)

        ' A runtime setting decides which pool form is copied: the full PoolPath when the setting
        ' contains "DBP", otherwise the short Datenpool.
        If CType(RARuntime.Instance.RADat(283), String).Contains("DBP") Then
          Me.Akte.PoolPath = .Akte.PoolPath
        Else
          Me.Akte.Datenpool = .Akte.Datenpool
        End If
        Me.PseudoRecordID = .PseudoRecordID
        Me.PseudoParentDocRecordID = .PseudoParentDocRecordID
        ' Reading the source's RecordGuid may generate a GUID and store it in the source's
        ' WDM_XML. This runs before the dictionary copy below, so the copied WDM_XML already holds
        ' that GUID.
        Me.RecordGuid = .RecordGuid
        Me.ParentRecordGuid = .ParentRecordGuid

        Me.Benutzer = .Benutzer
        ' When the source has no document date, its getter returns the current time, so the copy
        ' always stores a concrete date.
        Me.Dokumentdatum = .Dokumentdatum
        Me.Geaendert = .Geaendert
        Me._BenPostfach.Copy(._BenPostfach)
        Me._HatUnerledigteVerfugungenObject.Copy(._HatUnerledigteVerfugungenObject)
        Me.ParentDocRecordID = .ParentDocRecordID
        Me.EinfuegeDatum = .EinfuegeDatum
        Me.WebAkteAbgeholtGesendetVonBenutzer = .WebAkteAbgeholtGesendetVonBenutzer
        Me._OrdnerID.Copy(._OrdnerID)
        Me._AktennummerObject.Copy(._AktennummerObject)
        Me._RecordID.Copy(._RecordID)

        Me.Rubrik = .Rubrik
        Me.AbsenderEmpfaenger = .AbsenderEmpfaenger
        Me.Schlagwort = .Schlagwort
        Me.Bemerkung = .Bemerkung
        Me.Sachbearbeiter = .Sachbearbeiter
        Me.Diktatzeichen = .Diktatzeichen
        Me.DocumentOwner = .DocumentOwner
        Me._objDateinameOrg.Copy(._objDateinameOrg)
        Me._objDateiname.Copy(._objDateiname)
        Me._objDateinameDruck.Copy(._objDateinameDruck)
        Me.Quelle = .Quelle
        Me.Ausgelagert = .Ausgelagert
        Me.WebAkte = .WebAkte
        Me.Signiert = .Signiert
        Me.DDNr = .DDNr
        Me.Order = .Order
        Me.RA_EPostAbsAkte = .RA_EPostAbsAkte
        Me.RA_EPostAbsName = .RA_EPostAbsName
        Me.RA_EPostAbsSB = .RA_EPostAbsSB
        Me.RA_EPostEmpfName = .RA_EPostEmpfName
        Me.RA_EPostEmpfSB = .RA_EPostEmpfSB
        Me.Eingangsstempel = .Eingangsstempel
        Me.Eingangsdatum = .Eingangsdatum
        Me.EingangAusgangModus = .EingangAusgangModus
        Me.EmpfaengerArt = .EmpfaengerArt
        Me.SourceModule = .SourceModule

        Me.GesendetAls_EMail = .GesendetAls_EMail
        Me.GesendetAls_Fax = .GesendetAls_Fax
        Me.GesendetAn_GBK = .GesendetAn_GBK
        Me.GesendetAn_beA = .GesendetAn_beA
        Me.GesendetAls_SofortNachricht = .GesendetAls_SofortNachricht
        Me.SendenAls_SofortNachricht = .SendenAls_SofortNachricht

        Me.Encryption = .Encryption
        Me.FulltextStatus = .FulltextStatus

        ' The array is cloned so later changes to one instance's child links do not show in the
        ' other.
        If .ChildLinks IsNot Nothing Then
          Me.ChildLinks = CType(.ChildLinks.Clone(), Integer())
        Else
          Me.ChildLinks = Nothing
        End If
        Me._DokumentBearbeitungStatus.Copy(._DokumentBearbeitungStatus)
        Me.ParentLink = .ParentLink

        ' Entries are copied one by one, so WDM_XML and the other tagged values are not shared
        ' with the source. The collections, workflow document and attribute files further down are
        ' shared by reference.
        If C.DataSourceDependentProperties Is Nothing Then
          If Me.DataSourceDependentProperties IsNot Nothing Then
            DataSourceDependentProperties.Clear()
          End If
        Else
          DataSourceDependentProperties.Clear()
          For Each keyvalue As KeyValuePair(Of String, String) In C.DataSourceDependentProperties
            DataSourceDependentProperties.Add(keyvalue.Key, String.Copy(keyvalue.Value))
          Next
        End If
        Me.DKSVonAnObject.setValue(.DKSVonAnObject)

        ' Kontakt Tag
        Me._sEPKTagKey = ._sEPKTagKey

        Me.VerfuegungCollection = .VerfuegungCollection
        Me.NotizenCollection = .NotizenCollection
        Me._eAkteDocumentWF = ._eAkteDocumentWF
        copyAttributeFileTmp(C)
        Me.ForeignKey = .ForeignKey
        Me.Deleted = .Deleted
        Me._IsContainerOfSignedDocs.Copy(._IsContainerOfSignedDocs)
        Me.VertrauenstellungCoUserIds = .VertrauenstellungCoUserIds
        Me.HasVertrauensStellung = .HasVertrauensStellung
        Me._hasVertrauensStellungObject.Copy(._hasVertrauensStellungObject)
        Me._VertrauenstellungCoUserIdsObject.Copy(._VertrauenstellungCoUserIdsObject)
        Me.IsDirty = .IsDirty
        C.AfterCopy(Me)
      End With
    End Sub

    ''' <summary>
    ''' Copy content from Row into 'me'
    ''' </summary>
    ''' <param name="row"></param>
    ''' <remarks></remarks>
    Friend Overridable Sub Copy(ByVal row As DMSDataSet.DMSDocumentsRow)
      ' Reset runs first so that every DBNull column keeps its default instead of a value from an
      ' earlier load.
      If (row Is Nothing) Then Exit Sub
      Reset()
      With row
        If Not .IsDatenpoolNull Then Me.Akte.Datenpool = .Datenpool

        If Not .IsBenutzerNull Then Me.Benutzer = CShort(.Benutzer)
        ' Dokumentdatum, Dateiname and RecordID are read without a null check, and the typed row
        ' accessor throws when such a column is DBNull.
        Me.Dokumentdatum = .Dokumentdatum
        If Not .IsGeaendertNull Then Me.Geaendert = .Geaendert
        If Not .IsBenPostfachNull Then Me._BenPostfach.Initialize(CShort(.BenPostfach))
        If Not .IsParentDocRecordIDNull Then Me.ParentDocRecordID = .ParentDocRecordID
        If Not .IsEinfuegeDatumNull Then Me.EinfuegeDatum = .EinfuegeDatum
        If Not .IsWebAkteAbgeholtGesendetVonBenutzerNull Then Me.WebAkteAbgeholtGesendetVonBenutzer = .WebAkteAbgeholtGesendetVonBenutzer
        If Not .IsOrderNull Then
          If DMSDocumentFolder.IsIDValid(.OrdnerID) Then
            Me._OrdnerID.Initialize(.OrdnerID)
          Else
            Me._OrdnerID.Initialize(DMSDocumentFolder.Empty)
          End If
        End If
        If Not .IsAkteNull Then Me._AktennummerObject.Initialize(New Aktennummer(.Akte))
        Me._RecordID.Initialize(.RecordID)

        ' These go through the property setters and may set IsDirty. Nothing here clears it, so
        ' the instance can be dirty after loading until SetPropertiesAsUnchanged runs.
        If Not .IsRubrikNull Then Me.Rubrik = .Rubrik
        If Not .IsAbsenderEmpfaengerNull Then Me.AbsenderEmpfaenger = .AbsenderEmpfaenger
        If Not .IsSchlagwortNull Then Me.Schlagwort = .Schlagwort
        If Not .IsBemerkungNull Then Me.Bemerkung = .Bemerkung
        If Not .IsSachbearbeiterNull Then Me.Sachbearbeiter = XMLtoString(.Sachbearbeiter)
        If Not .IsDiktatzeichenNull Then Me.Diktatzeichen = .Diktatzeichen
        If Not .IsDiktatzeichenDocumentOwnerNull Then Me.DocumentOwner = .DiktatzeichenDocumentOwner
        If Not .IsDateinameOrgNull Then Me._objDateinameOrg.Initialize(.DateinameOrg)
        Me._objDateiname.Initialize(.Dateiname)
        If Not .IsDateinameDruckNull Then Me._objDateinameDruck.Initialize(.DateinameDruck)
        If Not .IsQuelleNull Then Me.Quelle = CType(.Quelle, EnumQuelle)
        If Not .IsAusgelagertNull Then Me.Ausgelagert = CType(.Ausgelagert, Auslagerungstyp)
        If Not .IsWebAkteNull Then ' Eigentlich etwas redundant... Wird bereits übers Setzen der APIWebAkteAbgeholtUebernommenVonBenutzer gesteuert!!!
          Me.WebAkte = CType(.WebAkte, StatusWebAkte)
        End If
        If Not .IsSigniertNull Then Me.Signiert = .Signiert
        If Not .IsDDNrNull Then Me.DDNr = .DDNr
        If Not .IsOrderNull Then Me.Order = .Order
        If Not .IsRA_EPostAbsAkteNull Then Me.RA_EPostAbsAkte = .RA_EPostAbsAkte
        If Not .IsRA_EPostAbsNameNull Then Me.RA_EPostAbsName = .RA_EPostAbsName
        If Not .IsRA_EPostAbsSBNull Then Me.RA_EPostAbsSB = .RA_EPostAbsSB
        If Not .IsRA_EPostEmpfNameNull Then Me.RA_EPostEmpfName = .RA_EPostEmpfName
        If Not .IsRA_EPostEmpfSBNull Then Me.RA_EPostEmpfSB = .RA_EPostEmpfSB
        If Not .IsEingangsstempelNull Then Me.Eingangsstempel = .Eingangsstempel
        If Not .IsEingangsdatumNull Then Me.Eingangsdatum = CType(.Eingangsdatum, Date?)
        If Not .IsEingangAusgangModusNull Then Me.EingangAusgangModus = CType(.EingangAusgangModus, EingangAusgangModi)
        If Not .IsEmpfaengerArtNull Then Me.EmpfaengerArt = CType(.EmpfaengerArt, EmpfaengerArt)
        If Not .IsSourceModuleNull Then Me.SourceModule = CType(.SourceModule, SourceModule)
        If Not .IsEncryptionNull Then Me.Encryption = CType(.Encryption, DocumentEncryption)

        If Not .IsGesendetAls_EMailNull Then Me.GesendetAls_EMail = .GesendetAls_EMail
        If Not .IsGesendetAls_FaxNull Then Me.GesendetAls_Fax = .GesendetAls_Fax
        If Not .IsGesendetAn_GBKNull Then Me.GesendetAn_GBK = .GesendetAn_GBK
        If Not .IsGesendetAls_SofortnachrichtNull Then Me.GesendetAls_SofortNachricht = .GesendetAls_Sofortnachricht

        ' Cloned so this instance does not hold the row's array.
        If Not .IsChildLinksNull Then Me.ChildLinks = CType(.ChildLinks.Clone(), Integer())
        If Not .IsParentLinkNull Then Me.ParentLink = .ParentLink

        If Not .IsDeletedNull Then Me.Deleted = .Deleted

        If Not .IsDokumentBearbeitungsStatusNull Then Me._DokumentBearbeitungStatus.Initialize(CInt(.DokumentBearbeitungsStatus))
        If Not .IsDKSVonAnNull Then Me.DKSVonAn = .DKSVonAn
        If Not .IsEPKTagNull Then Me.EPKTag = .EPKTag

        If Not .IsIsCotainerOfSignedDocsNull Then Me.IsContainerOfSignedDocs = .IsCotainerOfSignedDocs
      End With
    End Sub

    ''' <summary>
    ''' Copies C into this instance, then clears C's workflow document and attribute-file
    ''' collections.
    ''' </summary>
    Public Overridable Sub SwapCopy(ByVal C As DMSDocumentFields)
      Me.Copy(C)
      C._eAkteDocumentWF = Nothing
      C._dicAttributeFileTmp?.Clear()
      C._dicAttributeFileTmp = Nothing
      C._hashAttrFileAutoDelete?.Clear()
      C._hashAttrFileAutoDelete = Nothing
    End Sub

    Protected Overridable Sub BeforeCopy(ByVal destionation As DMSDocumentFields)
    End Sub

    Protected Overridable Sub AfterCopy(ByVal destionation As DMSDocumentFields)
    End Sub


    Private Shared _FieldNamesToCompare As IEnumerable(Of String)
    Private Shared _EnumarableFieldNamesToCompare As IEnumerable(Of String)

    ''' <summary>
    ''' _theTrace must exist before any attribute-file or lock method logs. Main is initialised
    ''' before instances use its pool and settings helpers.
    ''' </summary>
    Shared Sub New()
      _theTrace = New clsTraceNet("DMSDocument", Tools.XPtraceAssemblyDebug)
      Main.Initialize()
      ' Two U+0001 characters. Sachbearbeiter returns this for user files, and SB maps it to and
      ' from the readable "____KEIN_SB____" marker.
      BenutzerAktenDummySB = New String(Convert.ToChar(1), 2)

      _FieldNamesToCompare = New String() {
            NameOf(DMSDocumentFields.RecordID),
            NameOf(DMSDocumentFields.Deleted),
            NameOf(DMSDocumentFields.HatUnerledigteVerfugungen),
            NameOf(DMSDocumentFields.BearbeitungStatus),
            NameOf(DMSDocumentFields.Dokumentdatum),
            NameOf(DMSDocumentFields.Bemerkung),
            NameOf(DMSDocumentFields.BenPostfach),
            NameOf(DMSDocumentFields.Benutzer),
            NameOf(DMSDocumentFields.AbsenderEmpfaenger),
            NameOf(DMSDocumentFields.Akte),
            NameOf(DMSDocumentFields.DateinameDruck),
            NameOf(DMSDocumentFields.Schlagwort),
            NameOf(DMSDocumentFields.Rubrik),
            NameOf(DMSDocumentFields.DKSVonAn),
            NameOf(DMSDocumentFields.Datenpool),
            NameOf(DMSDocumentFields.PoolPath),
            NameOf(DMSDocumentFields.Quelle),
            NameOf(DMSDocumentFields.OrdnerID),
            NameOf(DMSDocumentFields.ParentDocRecordID),
            NameOf(DMSDocumentFields.Sachbearbeiter),
            NameOf(DMSDocumentFields.Diktatzeichen),
            NameOf(DMSDocumentFields.SourceModule),
            NameOf(DMSDocumentFields.DDNr),
            NameOf(DMSDocumentFields.EingangAusgangModus),
            NameOf(DMSDocumentFields.Eingangsdatum),
            NameOf(DMSDocumentFields.Eingangsstempel),
            NameOf(DMSDocumentFields.EmpfaengerArt),
            NameOf(DMSDocumentFields.Ausgelagert),
            NameOf(DMSDocumentFields.Dateiname),
            NameOf(DMSDocumentFields.DateinameOrg),
            NameOf(DMSDocumentFields.EPKTag),
            NameOf(DMSDocumentFields.DocumentOwner),
            NameOf(DMSDocumentFields.Encryption),
            NameOf(DMSDocumentFields.ForeignKey),
            NameOf(DMSDocumentFields.GesendetAls_EMail),
            NameOf(DMSDocumentFields.GesendetAls_Fax),
            NameOf(DMSDocumentFields.GesendetAls_SofortNachricht),
            NameOf(DMSDocumentFields.GesendetAn_GBK),
            NameOf(DMSDocumentFields.Order),
            NameOf(DMSDocumentFields.ParentLink),
            NameOf(DMSDocumentFields.RA_EPostAbsAkte),
            NameOf(DMSDocumentFields.RA_EPostAbsName),
            NameOf(DMSDocumentFields.RA_EPostAbsSB),
            NameOf(DMSDocumentFields.RA_EPostEmpfName),
            NameOf(DMSDocumentFields.RA_EPostEmpfSB),
            NameOf(DMSDocumentFields.Signiert),
            NameOf(DMSDocumentFields.SofortnachrichtSender),
            NameOf(DMSDocumentFields.Verschluesselt),
            NameOf(DMSDocumentFields.WebAkte),
            NameOf(DMSDocumentFields.WebAkteAbgeholtGesendetVonBenutzer)
            }

      ' Enumerable members are kept apart from the scalar members in their own list.
      _EnumarableFieldNamesToCompare = New String() {
        NameOf(DMSDocumentFields.ChildLinks),
        NameOf(DMSDocumentFields.NotizenCollection),
        NameOf(DMSDocumentFields.VerfuegungCollection)
            }
    End Sub

    ''' <summary>
    ''' Equality is handed to Tools.Equals with the two name lists built in the shared constructor.
    ''' A new property is only passed for comparison once its name is added there. Each comparison
    ''' step is forwarded to the ComparingData event.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      Return Tools.Equals(Of DMSDocumentFields)(
        _FieldNamesToCompare,
        _EnumarableFieldNamesToCompare,
        Me, obj, AddressOf _ComparingData)
    End Function

    Private Sub _ComparingData(sender As Object, e As ComparingDataEventArgs)
      RaiseEvent ComparingData(Me, e)
    End Sub

    ''' <summary>
    ''' The hash is the RecordID. All unsaved documents hash to 0, and the hash changes once a
    ''' RecordID is assigned, so an instance must not stay in a hashed collection across a save.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
      Return Me.RecordID
    End Function

    <XmlIgnore()>
    Default Public Overridable Property DataSourceDependentProperty_String(ByVal sPropertyName As String) As String
      Get
        Dim sValue As String = ""
        If DataSourceDependentProperties IsNot Nothing AndAlso
           Not DataSourceDependentProperties.TryGetValue(sPropertyName, sValue) Then
          sValue = ""
        End If
        Return sValue
      End Get
      Set(ByVal Value As String)
        If DataSourceDependentProperties IsNot Nothing Then
          Dim dict As Dictionary(Of String, String) = DataSourceDependentProperties
          ' Nothing or empty removes the key. This matches the getter, which returns "" for a
          ' missing key.
          If Not String.IsNullOrEmpty(Value) Then
            If dict.ContainsKey(sPropertyName) Then
              If Not String.Equals(dict(sPropertyName), Value) Then
                dict(sPropertyName) = Value
                IsDirty = True
              End If
            Else
              dict.Add(sPropertyName, Value)
              IsDirty = True
            End If
          Else
            If dict.ContainsKey(sPropertyName) Then
              dict.Remove(sPropertyName)
              IsDirty = True
            End If
          End If
          dict = Nothing
        End If
      End Set
    End Property

    ''' <summary>
    ''' Get the property as a long (Int64) value. 
    ''' </summary>
    ''' <param name="sPropertyName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property DataSourceDependentProperty_Long(
                                       ByVal sPropertyName As String) As Long
      Get
        Dim iValue As Long = 0
        If DataSourceDependentProperties IsNot Nothing Then
          Dim sValue As String = ""
          If DataSourceDependentProperties.TryGetValue(sPropertyName, sValue) Then
            If Not Long.TryParse(sValue, iValue) Then
              iValue = 0
            End If
          Else
            iValue = 0
          End If
        End If
        Return iValue
      End Get
      Set(ByVal Value As Long)
        If DataSourceDependentProperties IsNot Nothing Then
          Dim dict As Dictionary(Of String, String) = DataSourceDependentProperties
          ' Zero is never stored; it removes the key. The getter returns 0 for a missing or
          ' unparsable key, so an absent key, "0" and "abc" all read as 0.
          If Value <> 0 Then
            If dict.ContainsKey(sPropertyName) Then
              If Not String.Equals(dict(sPropertyName), Value.ToString) Then
                dict(sPropertyName) = Value.ToString
                IsDirty = True
              End If
            Else
              dict.Add(sPropertyName, Value.ToString)
              IsDirty = True
            End If
          Else
            If dict.ContainsKey(sPropertyName) Then
              dict.Remove(sPropertyName)
              IsDirty = True
            End If
          End If
          dict = Nothing
        End If
      End Set
    End Property

#End Region

    ''' <summary>
    ''' Set all properties into this state of "unchanged"
    '''  Usually we call this from DataSource/Aktenregister, when
    ''' we have stored all data into our Datasource And now want To reset
    ''' the change state, So that you know what you have to change, when you
    ''' anytime later call it again.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetPropertiesAsUnchanged()
      ' alle Eigenschaften durchgehen und prüfen
      ' Einzeleigenschaften über ChangingData
      ' Mehrere Eigenschaften über Dirty
      ' Eine Eigenschaft verhält sich über ChangingData
      ' wie ein Dirty, nur das eine Eigenschaft die
      _RecordID.Initialize(RecordID)
      ' Eigenschaften i.d.R. nicht geändert
      ' bzw. geladen im Mehrbenutzerbetrieb
      ' BenPostfach   
      _BenPostfach.Initialize(BenPostfach)
      ' Bei den Geschäftsobjekten angelegt 
      ' bei Dokumenten wird und ist das Aktenobjekt gesetzt.
      _AktennummerObject.Initialize(Akte)
      ' Each ChangingData field is re-initialised with its current value. Plain fields have no
      ' such counterpart and rely on IsDirty alone.
      _OrdnerID.Initialize(OrdnerID)
      _objDateiname.Initialize(Dateiname)
      _objDateinameDruck.Initialize(DateinameDruck)
      _objDateinameOrg.Initialize(DateinameOrg)

      ' Komisch, Typsdproblematik, er weigert sich in unter sort zu übergeben, immer gleiche Frage auch bei DokumentBearbeitungStatus als Property
      _DokumentBearbeitungStatus.Initialize(CInt(DokumentBearbeitungStatus))
      _bSigniertObject.Initialize(Signiert)
      _IsContainerOfSignedDocs.Initialize(IsContainerOfSignedDocs)

      ' Set the Entity Dirty flag to false to indicate the current values are unchanged.
      ' What if child objects ( Notizen) are dirty ?
      ' OK then the Notize is dirty but what does the Arbeitsgebiet object say? It's unchanged.
      ' So now we know Notizen is dirty but the object still is not!
      IsDirty = False
    End Sub

    Public Function GetArchivQuelleIfArchived() As EnumQuelle
      ' Es geht darum, wenn eine Version archiviert wird, dann muss eine neue
      ' Zeile (Datensatz erzeugt werden. In diese /achricht wird die Quelle
      ' auf die der Version gesetzt. Damit diese "Neue archivierte Zeile auch gebündelt wird und
      ' später auch gefiltert wird, bekommt die archivierte Zeile die für die Version passende
      ' Archivversion, angepasst für die jeweilige TV
      ' z.B. Word_Druckausgabe ---> Word_Archiviert
      Select Case Me.Quelle
        Case EnumQuelle.Briefdatei_Neu,
                 EnumQuelle.Briefdatei_Gedruckt,
                 EnumQuelle.Briefdatei_Gelesen
          ' Letter-file sources have no word processor of their own in
          ' GetTextverarbeitungFromQuelle, so the preferred one from the settings decides. If that
          ' is none of the three below, the current source is returned.
          Select Case (GetTextverarbeitungFromQuelle(Me.Quelle))
            Case Textverarbeitung.KTV
              Return EnumQuelle.KTV_Archiviert
            Case Textverarbeitung.MSWord
              Return EnumQuelle.Word_Archiviert
            Case Textverarbeitung.OpenOffice
              Return EnumQuelle.OpenOffice_Archiviert
          End Select
        Case EnumQuelle.Insolvenz_Druckdatei : Return EnumQuelle.Insolvenz_Archiviert
        Case EnumQuelle.KTV_Druckdatei : Return EnumQuelle.KTV_Archiviert
        Case EnumQuelle.KTV_Entwurf_PDF : Return EnumQuelle.KTV_Archiviert
        Case EnumQuelle.KTV_Entwurf_PDF_Text : Return EnumQuelle.KTV_Endfassung_PDF_Text
        Case EnumQuelle.KTV_Entwurf_Text : Return EnumQuelle.KTV_Archiviert
        Case EnumQuelle.Word_Druckdatei : Return EnumQuelle.Word_Archiviert
        Case EnumQuelle.Word_Entwurf_PDF : Return EnumQuelle.Word_Archiviert
        Case EnumQuelle.Word_Entwurf_PDF_Text : Return EnumQuelle.Word_Endfassung_PDF_Text
        Case EnumQuelle.Word_Entwurf_Text : Return EnumQuelle.Word_Archiviert

        Case EnumQuelle.OpenOffice_Druckdatei : Return EnumQuelle.OpenOffice_Archiviert
        Case EnumQuelle.OpenOffice_Entwurf_PDF : Return EnumQuelle.OpenOffice_Archiviert
        Case EnumQuelle.OpenOffice_Entwurf_PDF_Text : Return EnumQuelle.OpenOffice_Endfassung_PDF_Text
        Case EnumQuelle.OpenOffice_Entwurf_Text : Return EnumQuelle.OpenOffice_Archiviert

        Case Else
      End Select
      Return Me.Quelle
    End Function

    Protected Function GetTextverarbeitungFromQuelle(ByVal eQuelle As EnumQuelle) As Textverarbeitung
      Select Case eQuelle
        Case EnumQuelle.Word_Druckdatei,
           EnumQuelle.Word_Entwurf_PDF,
           EnumQuelle.Word_Entwurf_Text,
           EnumQuelle.Word_Entwurf_PDF_Text
          Return Textverarbeitung.MSWord
        Case EnumQuelle.KTV_Druckdatei,
           EnumQuelle.KTV_Entwurf_PDF,
           EnumQuelle.KTV_Entwurf_Text,
           EnumQuelle.KTV_Entwurf_PDF_Text
          Return Textverarbeitung.KTV
        Case EnumQuelle.OpenOffice_Entwurf_PDF,
             EnumQuelle.OpenOffice_Entwurf_Text,
             EnumQuelle.OpenOffice_Entwurf_PDF_Text,
             EnumQuelle.OpenOffice_Druckdatei
          Return Textverarbeitung.OpenOffice
        Case Else
          ' Sources not tied to a word processor report the preferred one from the settings, so
          ' the result can change with configuration.
          Return Main.Settings.BevorzugteTV
      End Select
    End Function

    ' Rückgabe der Quellen, die zu einem gewissen Modus gehören
    Friend Shared Function GetDMSModeQuelleList(ByVal mode As DMSModes) As EnumQuelle()
      ' A source is listed when its own mode shares any of the four flags with mode. For example,
      ' DocAndPreview yields only the four letter-file sources.
      Dim aryTmp() As EnumQuelle =
          CType(System.Enum.GetValues(GetType(EnumQuelle)), EnumQuelle())
      Dim list As New System.Collections.Generic.List(Of EnumQuelle)(aryTmp.Length)
      For Each q As EnumQuelle In aryTmp
        Dim blnAdd As Boolean = False
        Dim qMode As DMSModes = GetDMSMode(q)
        If (mode And qMode).Contains(DMSModes.TextViewKTV) Then blnAdd = True
        If Not blnAdd Then
          If (mode And qMode).Contains(DMSModes.TextViewWordTV) Then blnAdd = True
        End If
        If Not blnAdd Then
          If (mode And qMode).Contains(DMSModes.DocAndPreview) Then blnAdd = True
        End If
        If Not blnAdd Then
          If (mode And qMode).Contains(DMSModes.HandledByA7) Then blnAdd = True
        End If
        If blnAdd Then
          list.Add(q)
        End If
      Next q
      Return list.ToArray
    End Function

    ''' <summary>
    ''' Only public properties declared on DMSDocumentFields itself are set, even on a subclass
    ''' instance. Node text is converted with Convert.ChangeType. A property that cannot be
    ''' converted or written, such as an enum, Guid or array, is reported through
    ''' Tools.ErrorMessage, and the loop goes on.
    ''' </summary>
    Public Sub LoadFromXMLNode(ByVal xmlnode As XmlNode)
      Dim t As Type = GetType(DMSDocumentFields)
      For Each p As System.Reflection.PropertyInfo In t.GetProperties()
        Dim pnode As XmlNode = xmlnode.SelectSingleNode(p.Name)
        If pnode IsNot Nothing Then
          Try
            t.InvokeMember(p.Name,
             System.Reflection.BindingFlags.SetProperty _
             Or System.Reflection.BindingFlags.Instance _
             Or System.Reflection.BindingFlags.Public _
             Or System.Reflection.BindingFlags.DeclaredOnly, Nothing, Me,
             New Object() {Convert.ChangeType(pnode.InnerText, p.PropertyType)})
          Catch exc As Exception
            Tools.ErrorMessage(exc, True)
          End Try
        End If
      Next p
    End Sub

    Friend Shared Function GetDMSMode(ByVal q As EnumQuelle) As DMSModes
      ' Numeric values without an enum member give NotValid; a stored 8 is one example.
      If Not System.Enum.IsDefined(GetType(EnumQuelle), q) Then Return DMSModes.NotValid
      Select Case q
        Case EnumQuelle.Briefdatei_Gedruckt, EnumQuelle.Briefdatei_Gelesen, EnumQuelle.Briefdatei_Neu, EnumQuelle.Veraltet_Briefdatei
          Return DMSModes.DocAndPreview
        ' Print files are text-view only, without HandledByA7, so a HandledByA7 filter leaves them
        ' out.
        Case EnumQuelle.Word_Druckdatei, EnumQuelle.KTV_Druckdatei, EnumQuelle.Insolvenz_Druckdatei, EnumQuelle.OpenOffice_Druckdatei
          Return DMSModes.TextViewKTV Or DMSModes.TextViewWordTV
        Case EnumQuelle.Veraltet_WordDocAndPreViewAR, EnumQuelle.Veraltet_KTVDocAndPreViewAR, EnumQuelle.KTV_Entwurf_PDF,
           EnumQuelle.Word_Entwurf_PDF, EnumQuelle.KTV_Entwurf_Text, EnumQuelle.Word_Entwurf_Text, EnumQuelle.Word_Entwurf_PDF_Text,
           EnumQuelle.KTV_Entwurf_PDF_Text, EnumQuelle.OpenOffice_Entwurf_PDF, EnumQuelle.OpenOffice_Entwurf_Text, EnumQuelle.OpenOffice_Entwurf_PDF_Text
          Return DMSModes.HandledByA7 Or DMSModes.TextViewKTV Or DMSModes.TextViewWordTV
        Case Else
          Return DMSModes.HandledByA7
      End Select
    End Function

    ''' <summary>
    ''' Only records with RecordID &gt; 0 are locked; RecordID 0 and negative IDs return True
    ''' without a lock. When ActivateDSLock is off, any lock held is released and True is returned.
    ''' </summary>
    Public Function Lock(Optional ByVal timeout_milliseconds As Integer = _LOCK_TIMEOUT_MILLISECONDS) As Boolean
      timeout_milliseconds = _LOCK_TIMEOUT_MILLISECONDS

      Dim bret As Boolean = False
      If Not ActivateDSLock Then
        Return ___Lock___Dummy___()
      End If

      Try
        ' Serialises Lock calls on the same instance, so two threads cannot create two lock
        ' objects.
        SyncLock _SyncObject
          _theTrace.funcIn("trying to lock DS {0}", RecordID)
          If RecordID > 0 Then
            If _Lock Is Nothing Then
              ' One lock object is kept per instance, named after the record ID. For example,
              ' RecordID 4711 gives "DMSDocumentLock_RecordID_4711".
              _Lock = Factories.CreateDMSDocFileLock(String.Format(_LOCK_MASK, RecordID))
            End If
            ' The lock call takes seconds, so the milliseconds are divided by 1000: 60000 becomes
            ' 60.
            bret = _Lock.Lock(CInt(timeout_milliseconds / 1000))

            If Not bret Then
              ' A failed lock is reported with the lock's LockInfo and returns False. The lock
              ' object is kept for the next try.
              Tools.ErrorMessage(New Exception(_Lock.LockInfo))
            End If
          Else
            bret = True
          End If
        End SyncLock
      Finally
        _theTrace.funcOut("Lock DS {0} --> {1}", RecordID, bret)
      End Try
      Return bret
    End Function

    ''' <summary>
    ''' Releases any lock held by this instance and always reports success. Lock uses this path when
    ''' ActivateDSLock is off.
    ''' </summary>
    Public Function ___Lock___Dummy___() As Boolean
      _theTrace.funcIn("Dummy Lock For DS {0}", RecordID)
      If _Lock IsNot Nothing Then
        _Lock.Unlock()
      End If
      _Lock = Nothing
      _theTrace.funcOut("Dummy Lock For DS {0}", RecordID)
      Return True
    End Function

    ''' <summary>
    ''' True whenever anyone holds the record, this instance included; isSelfLocked tells the two
    ''' apart.
    ''' </summary>
    Public Function isLocked() As Boolean
      If _Lock IsNot Nothing Then
        Return _Lock.LockType <> LockType.FreeForLock
      Else
        Return False
      End If
    End Function

    Public Function isSelfLocked() As Boolean
      If (_Lock IsNot Nothing) Then
        Return _Lock.LockType = LockType.LockedByMe
      Else
        Return False
      End If
    End Function

    Public Sub Unlock()
      Dim bunlocked As Boolean = True
      Try
        If _Lock IsNot Nothing Then
          _theTrace.logInfo("trying to unlock DS {0}", RecordID)

          _Lock.Unlock()
          ' The lock object is kept while the lock is still not free, so isLocked and isSelfLocked
          ' go on reflecting it. Exceptions here are ignored.
          bunlocked = _Lock.LockType = LockType.FreeForLock
          If bunlocked Then _Lock = Nothing
          _theTrace.funcOut("unlock DS {0} --> {1}", RecordID, bunlocked)
        End If
      Catch exc As Exception

      End Try
    End Sub

    Public Function GetFriendlyFileName() As String
      Dim tmp As String = String.Empty
      ' Falls back to the file number plus "Datei" when Bemerkung is blank. Path separators, the
      ' volume separator and invalid file-name characters become "_", so "Brief 1/2: Entwurf"
      ' becomes "Brief 1_2_ Entwurf".
      tmp = Bemerkung.Trim()
      If String.IsNullOrEmpty(tmp) Then
        tmp = Akte.Akte + "Datei"
      End If
      tmp = CStr(tmp.RAReplace({IO.Path.AltDirectorySeparatorChar, IO.Path.DirectorySeparatorChar, IO.Path.VolumeSeparatorChar}, "_").
        RAReplace(IO.Path.GetInvalidFileNameChars, "_"))
      Return tmp
    End Function

#Region " Tag-Wdm-Xml "

    ''' <summary>
    ''' Every read parses the whole WDM_XML string. Every write parses it, changes one tag and
    ''' stores the complete re-serialized document, so setting many tags repeats that work each
    ''' time.
    ''' </summary>
    <XmlIgnore()>
    Public Property taggedAppStringValue(ByVal sTagName As String) As String
      Get
        Dim xml As XmlDocument = modWdmXmlHelper.GetXmlDocumentForExtraInfo(Me(C_DSDP_WDM_XML))
        Return CType(modWdmXmlHelper.GetExtraInfoString(xml, sTagName, ""), String)
      End Get
      Set(ByVal value As String)
        Dim xml As XmlDocument = modWdmXmlHelper.GetXmlDocumentForExtraInfo(Me(C_DSDP_WDM_XML))
        modWdmXmlHelper.SetExtraInfo(xml, sTagName, value, False)
        ' Storing through the indexer sets IsDirty only when the serialized text differs.
        Me(C_DSDP_WDM_XML) =
                       modWdmXmlHelper.GetXMLStringFromXmlDocument(xml)
      End Set
    End Property

    Const C_MARKED_AS_READ_WDM_XML As String = "MarkedAsRead"
    Public Property MarkedAsRead() As Boolean
      Get
        ' Only the exact text "True" counts; a missing tag or "true" reads as False. The setters
        ' write "False" rather than removing the tag.
        Return (CType(taggedAppStringValue(C_MARKED_AS_READ_WDM_XML), String).RANoNothing = "True")
      End Get
      Set(ByVal value As Boolean)
        Dim sValue As String = "False"
        If value Then sValue = "True"
        taggedAppStringValue(C_MARKED_AS_READ_WDM_XML) = sValue
      End Set
    End Property

    Const C_MARKED_AS_CONFIDENTIAL_WDM_XML As String = "MarkedAsConfidential"
    Public Property MarkedAsConfidential() As Boolean
      Get
        Return (CType(taggedAppStringValue(C_MARKED_AS_CONFIDENTIAL_WDM_XML), String).RANoNothing = "True")
      End Get
      Set(ByVal value As Boolean)
        Dim sValue As String = "False"
        If value Then sValue = "True"
        taggedAppStringValue(C_MARKED_AS_CONFIDENTIAL_WDM_XML) = sValue
        ' Any assignment, False included, sets NeedToBeStampedAsConfidential.
        Me.NeedToBeStampedAsConfidential = True
      End Set
    End Property

    Const C_NEED_TO_BE_STAMPED_AS_CONFIDENTIAL_WDM_XML As String = "NeedToBeStampedAsConfidential"
    ''' <summary>
    ''' return true, if the Document need To be stamped as confidential, which is not done yet. Indicate
    ''' the time of delivery to the client before.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public Property NeedToBeStampedAsConfidential() As Boolean
      Get
        Return (CType(taggedAppStringValue(C_NEED_TO_BE_STAMPED_AS_CONFIDENTIAL_WDM_XML), String).RANoNothing = "True")
      End Get
      Set(ByVal value As Boolean)
        Dim sValue As String = "False"
        If value Then sValue = "True"
        taggedAppStringValue(C_NEED_TO_BE_STAMPED_AS_CONFIDENTIAL_WDM_XML) = sValue
      End Set
    End Property

    Private Const C_EEB_IDs_WDM_XML As String = "EEBIDs"
    Public Property eEB_IDs() As String()
      Get
        Return geteEBIDs()
      End Get
      Set(ByVal arrIDs As String())
        seteEBIDs(arrIDs)
      End Set
    End Property

    ''' <summary>
    ''' The whole list is rewritten without the append flag. An ID that is already present leaves
    ''' the content unchanged.
    ''' </summary>
    Public Sub addeEBID(ByVal sID As String)
      If String.IsNullOrEmpty(sID) Then Return
      Dim lstIDs = geteEBIDs.ToList
      If Not lstIDs.Contains(sID) Then lstIDs.Add(sID)
      seteEBIDs(lstIDs.ToArray)
    End Sub

    ''' <summary>
    ''' Only IDs not yet stored are written, and with the append flag, so the stored IDs are kept.
    ''' An ID already present is not written again.
    ''' </summary>
    Public Sub addeEBIDs(ByVal arrIDs As String())
      If arrIDs Is Nothing Then Return
      Dim lstE = geteEBIDs.ToList
      Dim lstR = arrIDs.ToList
      For Each it In lstE
        If lstR.Contains(it) Then
          lstR.Remove(it)
        End If
      Next
      If lstR.Count > 0 Then
        seteEBIDs(lstR.ToArray, True)
      End If
    End Sub

    ''' <summary>
    ''' return TRUE, if there are any eEB-IDs associated to this document,
    ''' otherwise FALSE
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function haseEBID() As Boolean
      Return geteEBIDs.Length > 0
    End Function

    ''' <summary>
    ''' return true, if the given sID is associated with this document
    ''' </summary>
    ''' <returns></returns>
    ''' <param name="sID"></param>
    ''' <remarks></remarks>
    Public Function haseEBID(ByVal sID As String) As Boolean
      If String.IsNullOrEmpty(sID) Then Return False
      Return geteEBIDs.ToList.Contains(sID)
    End Function

    ''' <summary>
    ''' removes the given sID from the list of eEBIDs associated with this document. Return
    ''' TRUE if sID is found in the register and has been removed; otherwise, FALSE. 
    ''' </summary>
    ''' <param name="sID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function removeeEBID(ByVal sID As String) As Boolean
      If String.IsNullOrEmpty(sID) Then Return False
      Dim lstIDs = geteEBIDs.ToList
      If lstIDs.Contains(sID) Then
        lstIDs.Remove(sID)
        seteEBIDs(lstIDs.ToArray)
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' clear register of eEBID associated with this document
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub cleareEBIDs()
      seteEBIDs(Nothing)
    End Sub

    ''' <summary>
    ''' Never returns Nothing. A missing tag gives an empty array, so callers can use Length and
    ''' ToList directly.
    ''' </summary>
    Friend Function geteEBIDs() As String()
      Dim xml As XmlDocument = modWdmXmlHelper.GetXmlDocumentForExtraInfo(Me(C_DSDP_WDM_XML))
      Dim arrIDs = modWdmXmlHelper.GetExtraInfo(xml, C_EEB_IDs_WDM_XML)
      If arrIDs Is Nothing Then
        Return (New List(Of String)).ToArray
      Else
        Return arrIDs
      End If
    End Function

    ''' <summary>
    ''' Nothing is written as an empty array, which is how cleareEBIDs empties the register.
    ''' </summary>
    Friend Sub seteEBIDs(ByVal arrIDs As String(), Optional bAppend As Boolean = False)
      Dim xml As XmlDocument = modWdmXmlHelper.GetXmlDocumentForExtraInfo(Me(C_DSDP_WDM_XML))
      If arrIDs Is Nothing Then
        modWdmXmlHelper.SetExtraInfo(xml, C_EEB_IDs_WDM_XML, (New List(Of String)).ToArray, bAppend)
      Else
        modWdmXmlHelper.SetExtraInfo(xml, C_EEB_IDs_WDM_XML, arrIDs, bAppend)
      End If
      Me(C_DSDP_WDM_XML) =
                     modWdmXmlHelper.GetXMLStringFromXmlDocument(xml)
    End Sub
    Public Property beASendeDatumString() As String
      Get
        Return taggedAppStringValue("beASendeDatum")
      End Get
      Set(ByVal value As String)
        taggedAppStringValue("beASendeDatum") = value
      End Set
    End Property

    Public Property beABearbeitungsStatus() As String
      Get
        Return taggedAppStringValue("beABearbStatus")
      End Get
      Set(ByVal value As String)
        taggedAppStringValue("beABearbStatus") = value
      End Set
    End Property

    <XmlIgnore()>
    Friend Property OCRNeedCheckDone() As Boolean
      Get
        Return (CType(taggedAppStringValue(C_OCR_NEED_CHECK_DONE), String).RANoNothing = "True")
      End Get
      Set(ByVal value As Boolean)
        Dim sValue As String = "False"
        If value Then sValue = "True"
        taggedAppStringValue(C_OCR_NEED_CHECK_DONE) = sValue
      End Set
    End Property
    Const C_OCR_NEED_CHECK_DONE As String = "OCRNeedCheckDone"

    ''' <summary>
    ''' das Original von einer Datei zugeordneten Datei benötigt eine OCR
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Friend Property OriginFileNeedOCR() As Boolean
      Get
        Return (CType(taggedAppStringValue(C_MAINFILE_NEED_OCR), String).RANoNothing = "True")
      End Get
      Set(ByVal value As Boolean)
        Dim sValue As String = "False"
        If value Then sValue = "True"
        taggedAppStringValue(C_MAINFILE_NEED_OCR) = sValue
      End Set
    End Property
    Const C_MAINFILE_NEED_OCR As String = "MainFileNeedOCR"


    ''' <summary>
    ''' Parameter für CLUseCase_HandleOCRNeedCheck
    ''' Haupt Datei des Dokumentes First choice is "DEV"
    ''' hat eine durchsetzbare Textebene
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Friend Property OCRMainFileSearchable() As Boolean
      Get
        Return (CType(taggedAppStringValue(C_MAIN_FILE_SEARCHABLE), String).RANoNothing = "True")
      End Get
      Set(ByVal value As Boolean)
        Dim sValue As String = "False"
        If value Then sValue = "True"
        taggedAppStringValue(C_MAIN_FILE_SEARCHABLE) = sValue
      End Set
    End Property
    Const C_MAIN_FILE_SEARCHABLE As String = "MainFileSearchable"

    ''' <summary>
    ''' Parameter für CLUseCase_HandleOCRNeedCheck
    ''' Haupt Datei des Dokumentes First choice is the "PRE"
    ''' hat eine durchsetzbare Textebene
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Friend Property OCRPreviewFileSearchable() As Boolean
      Get
        Return (
                CType(
                         taggedAppStringValue(C_PREVIEW_FILE_SEARCHABLE),
                         String).RANoNothing = "True")
      End Get
      Set(ByVal value As Boolean)
        Dim sValue As String = "False"
        If value Then sValue = "True"
        taggedAppStringValue(C_PREVIEW_FILE_SEARCHABLE) = sValue
      End Set
    End Property
    Const C_PREVIEW_FILE_SEARCHABLE As String = "PreviewFileSearchable"

    ''' <summary>
    ''' Parameter für der beA Document Conformance 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()>
    <Browsable(False)>
    Public Property PDFbeAConformanceFlags() As CbeAConformance.EnumbeAConformanceFlags
      Get
        Dim strFlags As String = taggedAppStringValue(C_PDF_beA_CONFORMANCE_FLAG)
        Dim tmpFlags As CbeAConformance.EnumbeAConformanceFlags = CType(0, CbeAConformance.EnumbeAConformanceFlags)
        ' Missing or non-numeric text gives no flags. The value is parsed as an unsigned number,
        ' so "5" sets bits 1 and 4.
        If Not String.IsNullOrEmpty(strFlags) Then
          Dim intFlags As UInteger = 0
          If UInteger.TryParse(strFlags, intFlags) Then

            tmpFlags = CType(intFlags, CbeAConformance.EnumbeAConformanceFlags)
          End If
        End If
        Return tmpFlags
      End Get
      Set(ByVal value As CbeAConformance.EnumbeAConformanceFlags)
        ' Stored as the unsigned number the getter parses.
        taggedAppStringValue(C_PDF_beA_CONFORMANCE_FLAG) = CUInt(value).ToString()
      End Set
    End Property
    Const C_PDF_beA_CONFORMANCE_FLAG As String = "PDFbeAConformanceFlag"

    ''' <summary>The record's id in the target source after a copy between data sources.</summary>
    <XmlIgnore()>
    <Browsable(False)>
    Friend Property RecordIDAfterCopy As Integer

#End Region

#Region " Aktennummer Changed"

    <XmlIgnore()>
    Friend WithEvents _eAkteDocumentWF As Selvolio.EAkte.Library.WF.Data.Document = Nothing

    ''' <summary>
    ''' Runs after every Akte assignment that leaves the instance dirty.
    ''' </summary>
    Private Sub OnAkteChanged()
      modDMSDocumentExtensions.validateWFDocOnAktenummerChanged(Me)
    End Sub

#End Region

#Region " Signierte Dokumente / Vertrauensstellung "

    Friend _IsContainerOfSignedDocs As New ChangingData(Of Boolean)()
    Friend _hasVertrauensStellungObject As New ChangingData(Of Boolean)()
    Private _vertrauenstellungUserIds As IEnumerable(Of Integer)
    Friend _VertrauenstellungCoUserIdsObject As New ChangingDataOfEnumerable(Of Integer)()

    Public Property IsContainerOfSignedDocs As Boolean
      Get
        Return _IsContainerOfSignedDocs.Value
      End Get
      Set(value As Boolean)
        If value <> _IsContainerOfSignedDocs.Value Then
          _IsContainerOfSignedDocs.Value = value
          ' Sets the field directly, which bypasses an overridden IsDirty setter;
          ' HasVertrauensStellung and VertrauenstellungCoUserIds do the same.
          _isDirty = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' The getter returns False while the VSX parameter is off, even when True is stored. The
    ''' setter drops the cached user list.
    ''' </summary>
    Public Property HasVertrauensStellung As Boolean
      Get
        Return DMSData.Aktennummer.IsVSXParamActive AndAlso _hasVertrauensStellungObject.Value
      End Get
      Set(value As Boolean)
        If _hasVertrauensStellungObject.Value <> value Then
          _hasVertrauensStellungObject.Value = value
          _vertrauenstellungUserIds = Nothing
          _isDirty = True
        End If
      End Set
    End Property

    Public ReadOnly Property IsCurrentUserInVertrauensStellung As Boolean
      Get
        ' Without VSX every user passes. A trust setting on the file takes precedence over the
        ' document's own.
        If DMSData.Aktennummer.IsVSXApplied Then
          Dim bResult As Boolean = True
          If Akte.HasVertrauensStellung Then
            bResult = Akte.IsInVertrauensStellung
          ElseIf HasVertrauensStellung Then
            bResult = VertrauenstellungUserIds.Contains(RARuntime.Instance.RABenutzer.lNummer)
          End If
          Return bResult
        Else
          Return True
        End If
      End Get
    End Property

    Public ReadOnly Property VertrauenstellungUserIds As IEnumerable(Of Integer)
      Get
        ' Built once and cached until HasVertrauensStellung or VertrauenstellungCoUserIds is set.
        ' It holds the file's clerks matched to their user numbers, the file clerk, the co-users,
        ' and the current user when DMSRights.Verwalter is set.
        If _vertrauenstellungUserIds Is Nothing Then
          If DMSData.Aktennummer.IsVSXParamActive Then
            Dim lstSB As IEnumerable(Of clsSachbearbeiter) = DMSData.Aktennummer.SachbearbeiterListe.Cast(Of clsSachbearbeiter)()
            Dim oAktenSB As clsSachbearbeiter = lstSB.FirstOrDefault(Function(item As clsSachbearbeiter) item.AktenSachbearbeiter = Akte.AktenSachbearbeiter)
            Me._vertrauenstellungUserIds = Akte?.clsAkte.colSBsZurAkte.Join(lstSB,
                Function(item As clsSBsZurAkte) item.sAktensachbearbeiter,
                Function(item As clsSachbearbeiter) item.AktenSachbearbeiter,
                Function(aktenSB As clsSBsZurAkte, sb As clsSachbearbeiter) sb.iBenutzerNr)
            If oAktenSB IsNot Nothing Then
              _vertrauenstellungUserIds = _vertrauenstellungUserIds.Union(Enumerable.Repeat(oAktenSB.iBenutzerNr, 1))
            End If
            If HasVertrauensStellung Then
              _vertrauenstellungUserIds = _vertrauenstellungUserIds.Union(VertrauenstellungCoUserIds)
            Else
              _vertrauenstellungUserIds = _vertrauenstellungUserIds.Union(Akte.CoSachbearbeiterUserIds)
            End If
            If DMSRights.Verwalter Then
              _vertrauenstellungUserIds = _vertrauenstellungUserIds.Union(Enumerable.Repeat(RARuntime.Instance.RABenutzer.lNummer, 1))
            End If
            ' ToArray fixes the LINQ chain, so it is not evaluated again on each read.
            _vertrauenstellungUserIds = _vertrauenstellungUserIds.ToArray()
          Else
            _vertrauenstellungUserIds = Enumerable.Empty(Of Integer)()
          End If
        End If
        Return _vertrauenstellungUserIds
      End Get
    End Property

    <XmlIgnore()>
    Public Property VertrauenstellungCoUserIds As IEnumerable(Of Integer)
      Get
        ' Stored co-users are visible only while HasVertrauensStellung is True, and Nothing reads
        ' as empty.
        If HasVertrauensStellung Then
          Return If(_VertrauenstellungCoUserIdsObject.Value Is Nothing, Enumerable.Empty(Of Integer)(), _VertrauenstellungCoUserIdsObject.Value)
        Else
          Return Enumerable.Empty(Of Integer)()
        End If
      End Get
      Set(value As IEnumerable(Of Integer))
        _VertrauenstellungCoUserIdsObject.Value = value
        _vertrauenstellungUserIds = Nothing
        _isDirty = True
      End Set
    End Property

#End Region

#Region " Enumerations "

    Public Enum Auslagerungstyp As Byte
      Keine = 0
      Festplatte = 1
      CD_DVD = 2
      ArchivLW = 3
      LocalWorkDir = 4
    End Enum

    Public Enum DocumentEncryption As Short
      NotEncrypted = 0
      Encrypted = 1
      Decrypted = 2
    End Enum

    Public Enum DokumentBearbeitungStati As Short
      Keine = 0
      Ueberfaellig = 1
      InBearbeitung = 2
      Erledigt = 3
      Abnahme = 4
      AbnahmeErfolgt = 5
      Erinnerung = 6
      Ruekruffbitte = 7
      SpäterErledigen = 8
    End Enum

    Public Enum EnumQuelle As Short
      <Obsolete, Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
      NotValid = 0
      Ausdruck = 1
      Fax_Eingang = 2
      Scan = 3
      WebAkteText = 4
      LostAndFound = 5
      Datei = 6
      Scan2 = 7
      KTV_Archiviert = 9
      Stapel = 10
      EMail_oder_EMailAnlage = 11
      Word_Archiviert = 12
      Dictanet_Wave = 13
      EingefügteDatei = 14
      Memo_Kurznotizen = 15
      <Obsolete, Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
      ArchiviertLaufwerk = 16
      <Obsolete, Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
      Archiviert_CD_DVD = 17
      Archivierungsübersicht = 18
      Aktennotiz = 19
      KTV_Druckdatei = 20
      Word_Druckdatei = 21
      Insolvenz_Druckdatei = 22
      DOS_Kommentar = 25
      ExelHide = 26
      Briefdatei_Neu = 30
      Briefdatei_Gedruckt = 31
      Briefdatei_Gelesen = 32
      Veraltet_Briefdatei = 34
      <Obsolete, Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
      GesendetAn_WebAkte = 35
      <Obsolete, Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
      EmpfangenAus_WebAkte = 36
      WDM = 37
      ERVuSig = 41
      ERVSig1 = 42
      ERVSig2 = 43
      EingefügteDatei2 = 44
      AdobePDF = 45
      Eingang_beA = 50
      Eingang_beA_KSW = 51
      Insolvenz_Archiviert = 61
      LotusNotes = 62
      Audio = 63
      Word_Entwurf_PDF = 65
      KTV_Entwurf_PDF = 66
      Veraltet_WordDocAndPreViewAR = 67
      Veraltet_KTVDocAndPreViewAR = 68
      KTV_Entwurf_Text = 69
      Word_Entwurf_Text = 70
      Word_Entwurf_PDF_Text = 71
      KTV_Entwurf_PDF_Text = 72
      Word_Endfassung_PDF_Text = 73
      KTV_Endfassung_PDF_Text = 74
      TelefonNotiz = 75
      Direktdruck_PDF = 76
      Memo_ENachricht = 77
      Gerichtsbriefkasten = 78
      SMS = 79
      Excel = 80
      RAE_Post = 81
      RAE_Post_Anlage = 83
      Lesebestaetigung = 84
      Empfangsbestaetigung = 85
      Sendebestaetigung = 86
      Empfangsbekenntnis = 87
      OpenOffice_Entwurf_PDF = 88
      OpenOffice_Entwurf_Text = 89
      OpenOffice_Entwurf_PDF_Text = 90
      OpenOffice_Endfassung_PDF_Text = 91
      OpenOffice_Archiviert = 92
      OpenOffice_Druckdatei = 93
      EVS = 94
      SuperCheck = 95
      Terminevorblatt = 96
      ' Other names the callers use (values not in the first commit: Webakte_An/Von are the obsolete
      ' WebAkte sources, the others are free numbers).
      _Unbekannt = 0
      POSTIN = 8
      Veraltet_EWF_Archiv = 33
      Webakte_An = 35
      Webakte_Von = 36
      AnRechtsschutz = 38
      AnKfzVersicherung = 39
      WebAkteSonstige = 40
      PapierArchiv = 27
      MissingArchiv = 28
      Aktenabschnitt = 82
      ' Sources of 045's print files (temporary entries and the archive sources they turn into; free numbers).
      tmpDruckdatei_pdf = 97
      tmpDruckVorlage_pdf = 98
      tmpWFDoc_Archiv = 99
      WFDoc_Archiv = 100
      tmpWFLink_Archiv = 101
      WFLink = 102
      tmpFDDoc_Archiv = 103
      tmpFDLink_Archiv = 104
      WFLink_Archiv = 105
      tmpSCAN_Archiv = 106
      eMailopz_Archiv = 107
      tmpMailLink_Archiv = 108
      Archiv_Link = 109
      ' Sources 006's E-Postfach documents name (free numbers).
      eqSonstigesProgramm = 110
      eqPostmellQRCodeOutput = 111
      ' Names 012 (selvolio.zv) uses for its e-file sources.
      DirektdruckPdf = Direktdruck_PDF
      Briefdatei = Briefdatei_Neu
    End Enum

    ''' <summary>
    ''' The values are powers of two so channels combine; e-mail and beA together give 17.
    ''' </summary>
    <Flags()>
    Private Enum EnumSendeStatus As Integer
      Keine = 0
      GesendetAls_EMail = 1
      GesendetAls_Fax = 2
      GesendetAn_GBK = 4
      GesendetAls_Sofortnachricht = 8
      GesendetAn_beA = 16
    End Enum

    Friend Enum StatusFulltext As Short
      NotIndexed = 0
      Indexed = -1
      CanBeIndexed = 1
      CouldNotBeIndexed = 2
    End Enum

    Public Enum StatusWebAkte As Integer
      Keine = 0
      GesendetAn_WebAkte = 1
      GesendetAn_Schadenmanager = 2
      GesendetAn_RechtsschutzManager = 3
      EmpfangenVon_WebAkte = 4
    End Enum

#End Region

  End Class

End Namespace
