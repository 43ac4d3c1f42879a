Imports galvolin.bu.dms.DMSData
Imports galvolin.bu.dms.Data.Filter
Imports System.Windows.Forms
Imports galvolin.bu.dms.General
Imports galvolin.common.ramain
Imports galvolin.common.out


Namespace Data
    Namespace DataSources

        '         *******************************************************************************************
        ''' <summary>
        ''' Dies ist eine Kopie der Klasse <see cref="DMSDocumentSource_Default_MDB"/>
        ''' , deren Pfadeinstellungen temporäre Ablageflächen für Backups vorsehen.
        ''' Diese Instanz hier ist für die spiegelnde Verarbeitung von E-Akte DMS-Dokumenten
        ''' gedacht. Ursprünglich wurde statelos die Verarbeitung auf dem Datenordner
        ''' des lokalen Rechners vorgesehen. Jetzt gehen wir aber c-state-full vor.
        ''' </summary>
        ''' <remarks>Die Datenbank laarchiv.mdb darf erst im 
        ''' <see cref="OpenConnection()"/>-Context (Bereich) geöffnet werden.
        ''' Zu diesem Zeitpunkt wird über <see cref="SetupNewConnectionObject()"/>
        ''' der korrekte Pfad der laarchiv.mdb des lokalen Rechners gesetzt. Während der Programmsession
        ''' soll diese DatenQuelle nicht geändert werden, aber möglich.</remarks>
        ''' <history>
        ''' </history>
        '''         *******************************************************************************************
        Friend Class DMSDocumentSource_LocalEAkte
            Inherits DMSDocumentSource_MDB
            'MDB (Access), da es schreibbar sein muss.

            Public Sub New()
                ' DatabaseName has to be set before DMSArchivPath is built, so the archive path
                ' and the file name belong together for this local e-file archive.
                MyBase.New()
                DatabaseName = "laarchiv.mdb"
                Dim LocalAkteDrive As String
                LocalAkteDrive = DMSSettings.LocalAkteDrive
                ' Drops the first three characters of DatPath and re-roots the rest on the local
                ' e-file drive. For example, "C:\ra\dat" on a drive "L:\" becomes "L:\ra\dat".
                ' DatPath must have at least three characters, or Substring throws.
                DMSArchivPath = StringExtensions.CombinePath(LocalAkteDrive, DatPath.Substring(3))
            End Sub

#Region "Overrides DMSDataSourceBase"

            Public Overrides Property AvailableMaintainanceJobs As Dictionary(Of String, Maintainance.IMaintainanceJob)
                Get
                    ' This reads the same backing field that the base classes fill. Replacing the
                    ' dictionary through the setter replaces the jobs offered for this source.
                    Return _AvailableMaintainanceJobs
                End Get
                Set(value As Dictionary(Of String, Maintainance.IMaintainanceJob))
                    _AvailableMaintainanceJobs = value
                End Set
            End Property
            ''' <summary>
            ''' Die expliziten lokale Archiv-Dokumente können gelöscht werden, 
            ''' aber das Begleitlogging findet KEIN Löschen einer LogReihe statt.
            ''' </summary>
            ''' <param name="doc"></param>
            ''' <param name="sFile"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            ''' <history>
            ''' </history>
            Friend Overrides Function MoveToTrash(ByVal doc As DMSDocumentFields, ByVal sFile As String) As Boolean
                ' An empty or missing file name deletes nothing and reports False.
                If Not String.IsNullOrEmpty(sFile) Then
                    ' bAbsolutPath True resolves the name to a full path before deletion. No log
                    ' row is removed, only the file.
                    Dim f As String = GetFilePath(sFile, "", True, "")
                    Return MyFile.KillFile(f, False)
                End If
                Return False
            End Function
            ''' <summary>
            ''' Liefert True, wenn ein Change-Tracking-Mechanismus existiert. Dann kann
            ''' auf teure Re-Synchronisationen verzichtet werden. 
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            ''' <history>
            ''' </history>
            Friend Overrides ReadOnly Property DataChangedListener() As Data.DMSDocumentChanged.DataChangedListener
                Get
                    ' Nothing means no change tracking here, so callers have to fall back to full
                    ' re-synchronisation.
                    Return Nothing
                End Get
            End Property
            Friend Overrides ReadOnly Property SupportsWebAkte As Boolean
                Get
                    Return False
                End Get
            End Property
            ''' <summary>
            ''' Neue Instanz, die direkt über die Factory erstellt werden soll.
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            ''' <history>
            ''' </history>
            Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
                ' New instances go through the factory with the LocalEAkte model, so the factory's
                ' setup applies to them too.
                Return CreateNewDataSource(DataSourceModel.LocalEAkte)
            End Function
#End Region
        End Class
    End Namespace
End Namespace
