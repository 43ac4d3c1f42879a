' Represents one WebAkte identified by an Aktennummer and forwards create, exists, delete and
' document-delete requests to a DMSDocumentDataSourceBase. The room/root-node ID is cached in
' m_WebAkteID. It is loaded lazily by WebAkteID, reloaded when the assigned Aktennummer raises
' Changed, and overwritten by CreateWebAkte. Assign Aktennummer before calling the create, delete
' or description methods, which throw ArgumentNullException otherwise. Dispose releases the data
' source only when a constructor created it, and unhooks the Changed handler.
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Data.DataSources

Namespace Data
    ''' <summary>
    ''' Klasse zur Behandlung einer WebAkte, die mit einer Aktennummer identifiziert werden kann.
    ''' </summary>
    Public Class WebAkte
        Implements IDisposable

        ''' <summary>
        ''' Every lookup and create/delete call goes through this source; it is set by each
        ''' constructor and cleared in Dispose.
        ''' </summary>
        Private _DataSource As DMSDocumentDataSourceBase
        ''' <summary>
        ''' True only when a constructor created the default data source itself. Dispose uses it so
        ''' that a source passed in by the caller is never disposed here.
        ''' </summary>
        Private m_bMyDataSource As Boolean = False

        ''' <summary>
        ''' The numeric values are explicit and not in declaration order, so code that stores or
        ''' compares them depends on these exact numbers, for example WebAkte_Text = 3.
        ''' </summary>
        Public Enum EnumManagerMode
            WebAkte = 0
            WebAkte_Text = 3
            Schadenmanager = 1
            Rechtschutzmanager = 2
        End Enum

        ''' <summary>
        ''' Identifies a WebAkte by the room ID and root node ID returned by the data source.
        ''' </summary>
        Public Class CWebAkteID
            Public Const IDERROR As Integer = -1
            Public Const IDNOTEXISTS As Integer = 0

            Private m_RoomID As Integer = 0
            Private m_RootNodeID As Integer = 0

            Public Property RoomID() As Integer
                Get
                    Return m_RoomID
                End Get
                Set(ByVal value As Integer)
                    m_RoomID = value
                End Set
            End Property

            Public Property RootNodeID() As Integer
                Get
                    Return m_RootNodeID
                End Get
                Set(ByVal value As Integer)
                    m_RootNodeID = value
                End Set
            End Property

            ''' <summary>
            ''' Only IDNOTEXISTS (0) counts as missing. For example, (5, 12) is valid, while (5, 0)
            ''' or (0, 12) is not.
            ''' </summary>
            Public ReadOnly Property IsValid() As Boolean
                Get
                    Return RoomID <> IDNOTEXISTS AndAlso RootNodeID <> IDNOTEXISTS
                End Get
            End Property

            ''' <summary>
            ''' Friend so that code outside the assembly must supply both IDs; the internal default
            ''' is the "not existing" pair (0, 0).
            ''' </summary>
            Friend Sub New()
                m_RoomID = IDNOTEXISTS
                m_RootNodeID = IDNOTEXISTS
            End Sub
            Public Sub New(ByVal RoomID As Integer, ByVal RootNodeID As Integer)
                m_RoomID = RoomID
                m_RootNodeID = RootNodeID
            End Sub

        End Class

        ''' <summary>
        ''' Cached ID of the current Aktennummer; Nothing means not yet loaded or cleared by setting
        ''' Aktennummer to Nothing.
        ''' </summary>
        Private m_WebAkteID As CWebAkteID

        Public ReadOnly Property WebAkteID() As CWebAkteID
            Get
                ' Loads lazily on first access. If Aktennummer is Nothing, the result stays
                ' Nothing and a later access tries again.
                If m_WebAkteID Is Nothing Then
                    If Not Aktennummer Is Nothing Then
                        m_WebAkteID = _DataSource.WebAkteGetWebAkte(Aktennummer)
                    End If
                End If
                Return m_WebAkteID
            End Get
        End Property

        ''' <summary>
        ''' Builds "Akte - description". The description format depends on whether RADat(134)
        ''' contains "K" or "k", and Contains is case-sensitive.
        ''' </summary>
        Friend Function GetWebAktenbezeichnung() As String
            If Aktennummer Is Nothing Then Throw New ArgumentNullException("Aktennummer")
            Dim RadatSendtpye As String
            ' The uppercase check comes first, so a value containing both "K" and "k" takes this
            ' branch and yields short plus long description separated by a space.
            If RARuntime.Instance.RADat(134).Contains("K") Then
                RadatSendtpye = $"{Aktennummer.AktenBezeichnungKurz} {Aktennummer.AktenBezeichnungLang}"
            ElseIf RARuntime.Instance.RADat(134).Contains("k") Then
                RadatSendtpye = Aktennummer.AktenBezeichnungLangExtended
            Else
                RadatSendtpye = Aktennummer.AktenBezeichnungKurzExtended
            End If
            Dim sAktenbezeichnung As String = $"{Aktennummer.Akte} - {RadatSendtpye}"

            Return sAktenbezeichnung
        End Function

        Friend Sub CheckWebAkteHeader(ByVal WebAkteID As CWebAkteID, ByVal sCurrentHeader As String)
        End Sub

        Private _Aktennummer As Aktennummer

        Public Property Aktennummer() As Aktennummer
            Get
                Return _Aktennummer
            End Get
            Set(ByVal value As Aktennummer)
                ' Moves the Changed subscription from the old Aktennummer to the new one, so only
                ' the current object can refresh the cached ID.
                If Not _Aktennummer Is Nothing Then
                    RemoveHandler _Aktennummer.Changed, AddressOf HandleAktennummerChange
                End If
                _Aktennummer = value
                If Not _Aktennummer Is Nothing Then
                    AddHandler _Aktennummer.Changed, AddressOf HandleAktennummerChange
                Else
                    ' Clearing the Aktennummer also drops the cached ID, so WebAkteID then returns
                    ' Nothing.
                    m_WebAkteID = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' Re-queries the data source each time the assigned Aktennummer reports a change, so the
        ''' cached ID follows the new number.
        ''' </summary>
        Private Sub HandleAktennummerChange(ByVal sender As Object, ByVal e As EventArgs)
            m_WebAkteID = _DataSource.WebAkteGetWebAkte(Aktennummer)
        End Sub

        ''' <summary>
        ''' Konstruktor mit der entsprechenden Datenquelle (Dokumentdatenbank)
        ''' </summary>
        Public Sub New()
            _DataSource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            m_bMyDataSource = True
        End Sub
        Public Sub New(ByVal ds As DMSDocumentDataSourceBase)
            _DataSource = ds
        End Sub
        Public Sub New(ByVal ds As DMSDocumentDataSourceBase, ByVal aktennummer As Aktennummer)
            _DataSource = ds
            Me.Aktennummer = aktennummer
        End Sub
        ''' <summary>
        ''' Chains to the (ds, aktennummer) constructor with a new default source, then marks it as
        ''' owned so Dispose releases it.
        ''' </summary>
        Public Sub New(ByVal aktennummer As Aktennummer)
            Me.New(DMSDocumentDataSourceBase.CreateNewDefaultDataSource, aktennummer)
            m_bMyDataSource = True
        End Sub

        ''' <summary>Überprüft, ob zu der Aktennummer bereits eine WebAkte angelegt wurde.</summary>
        ''' <param name="Aktennummer">Die existente Aktennummer</param>
        ''' <returns>True, wenn für die Aktennummer bereits eine WebAkte existiert, ansonsten False</returns>
        ''' <remarks>Die Aktennummer muss bereits WebAkte-Enabled sein</remarks>
        Public Function WebAkteExists(ByVal Aktennummer As String) As Boolean
            ' The string overloads only wrap the number in an Aktennummer and delegate to the
            ' Aktennummer overload.
            Return WebAkteExists(New Aktennummer(Aktennummer))
        End Function
        Public Function WebAkteExists(ByVal poolpath As String, ByVal Aktennummer As String) As Boolean
            Return WebAkteExists(New Aktennummer(poolpath, Aktennummer))
        End Function
        ''' <summary>
        ''' Does a fresh lookup without touching the cached ID. The result is True only when the
        ''' source returns an ID and both of its parts are non-zero.
        ''' </summary>
        Public Function WebAkteExists(ByVal Aktennummer As Aktennummer) As Boolean
            Dim gibtEsSchon As CWebAkteID = _DataSource.WebAkteGetWebAkte(Aktennummer)
            Dim b As Boolean = Not (gibtEsSchon Is Nothing)
            If b Then
                Return gibtEsSchon.IsValid
            End If
            Return False
        End Function
        ''' <summary>
        ''' Reverse lookup from an ID to its Aktennummer; shared, so the caller supplies the data
        ''' source.
        ''' </summary>
        Public Shared Function GetWebAkte(ByVal ds As DMSDocumentDataSourceBase, ByVal id As CWebAkteID) As Aktennummer
            Return ds.WebAkteGetWebAkte(id)
        End Function

        ''' <summary>
        ''' Legt eine WebAkte zur entsprechenden Aktennummer an.
        ''' </summary>
        ''' <remarks>
        ''' Eine WebAkte entspricht einem Raum auf dem Server. Diesem werden User zugewiesen. Unter diesem Raum kann dann später mit Hilfe anderer Schnittstellen (COM-Schnittstelle,
        ''' MMC, RAZAP) die entsprechende Struktur eingerichtet werden.
        '''
        ''' Im Raum werden bereits die spezifischen User (aufgrund des Zugriffs auf die Adressendatei) angelegt. Zusätzlich wird die richtige Bezeichnung des Raums, nämlich der Aktennummer,
        ''' das Aktensummary (KurzBez + Gegner) und der Beschreibung (Zusatztext) gesetzt.
        ''' </remarks>
        Public Sub CreateWebAkte(ByVal msgCaption As String, ByVal additionalMsgText As String, ByVal showPermissions As Boolean)
            If Aktennummer Is Nothing Then Throw New ArgumentNullException("Aktennummer")
            ' The returned ID replaces the cache, so WebAkteID afterwards reflects the new WebAkte
            ' without another lookup. The description comes from GetWebAktenbezeichnung.
            m_WebAkteID = _DataSource._clsWebAkte.CreateWebAkte(Aktennummer, GetWebAktenbezeichnung(), msgCaption, additionalMsgText, showPermissions)
        End Sub
        ''' <summary>
        ''' The shorter overloads pass "" for the omitted texts, and the parameterless one passes
        ''' True for showPermissions.
        ''' </summary>
        Public Sub CreateWebAkte(ByVal msgCaption As String, ByVal showPermissions As Boolean)
            If Aktennummer Is Nothing Then Throw New ArgumentNullException("Aktennummer")
            m_WebAkteID = _DataSource._clsWebAkte.CreateWebAkte(Aktennummer, GetWebAktenbezeichnung(), msgCaption, "", showPermissions)
        End Sub
        Public Sub CreateWebAkte(ByVal showPermissions As Boolean)
            If Aktennummer Is Nothing Then Throw New ArgumentNullException("Aktennummer")
            m_WebAkteID = _DataSource._clsWebAkte.CreateWebAkte(Aktennummer, GetWebAktenbezeichnung(), "", "", showPermissions)
        End Sub
        Public Sub CreateWebAkte()
            If Aktennummer Is Nothing Then Throw New ArgumentNullException("Aktennummer")
            m_WebAkteID = _DataSource._clsWebAkte.CreateWebAkte(Aktennummer, GetWebAktenbezeichnung(), "", "", True)
        End Sub

        ''' <summary>
        ''' Löscht eine bestehende WebAkte.
        ''' </summary>
        ''' <returns>True bei Erfolg, ansonsten False</returns>
        Public Function DeleteWebAkte() As Boolean
            If Aktennummer Is Nothing Then Throw New ArgumentNullException("Aktennummer")
            ' Only forwards the delete request and returns its result; the cached ID is not
            ' changed here.
            Return _DataSource._clsWebAkte.DeleteWebAkte(Aktennummer)
        End Function

        ''' <summary>
        ''' Shared and independent of any data source. It uses its own COM wrapper to fill a
        ''' clsFiles object, then converts that into a WebAkteFileCollection. The collection is
        ''' empty when nothing is filled in.
        ''' </summary>
        Public Shared Function GetNewDocumentsEx() As WebAkteFileCollection
            Dim CWebAkte As New galvolin.bu.dms.Data.COMWrapper.clsWebAkteCOMWrapper
            Dim win _
               As New galvolin.bu.dms.Data.COMWrapper.clsFiles
            Dim List As New WebAkteFileCollection

            CWebAkte.GetNewDocumentsEx(win)
            If Not win Is Nothing Then List.FromClsFiles(win)

            Return List

        End Function

        ''' <summary>
        ''' Returns False without any call when the data source has no _clsWebAkte object. This
        ''' overload passes True for bNurAusWebAkte.
        ''' </summary>
        Public Function DeleteDocument(ByVal DMSDocumentRecordID As Integer) As Boolean
            If _DataSource._clsWebAkte IsNot Nothing Then
                Return _DataSource._clsWebAkte.bDeleteDocument(DMSDocumentRecordID, True)
            End If
            Return False
        End Function
        Public Function DeleteDocument(ByVal DMSDocumentRecordID As Integer, ByVal bNurAusWebAkte As Boolean) As Boolean
            If _DataSource._clsWebAkte IsNot Nothing Then
                Return _DataSource._clsWebAkte.bDeleteDocument(DMSDocumentRecordID, bNurAusWebAkte)
            End If
            Return False
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' So ermitteln redundante Aufrufe.

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The disposedValue guard makes repeated calls do nothing after the first.
            If Not Me.disposedValue Then
                If disposing Then
                    If m_bMyDataSource Then
                        _DataSource.Dispose()
                    End If
                    _DataSource = Nothing
                    ' Unhooking stops the Aktennummer's Changed event from calling back into a
                    ' disposed instance, whose _DataSource is already Nothing.
                    If Not _Aktennummer Is Nothing Then
                        RemoveHandler _Aktennummer.Changed, AddressOf HandleAktennummerChange
                        _Aktennummer = Nothing
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean)Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overrides Sub Finalize()
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean)Bereinigungscode ein.
            Dispose(True)
            MyBase.Finalize()
        End Sub
#End Region


    End Class

End Namespace
