' Acts as a storage data source that writes documents into the archive-drive SQL store. Record,
' note, disposition and folder deletes and changes become logged no-ops. Saving marks each
' document as outsourced to the archive drive and sets bit 15 of its archive ID, and
' insertDataWithID reports failure for any ID. The no-op methods report success or hand back the
' object's own RecordID, so callers carry on as if the change had been stored.
Imports galvolin.common.RegItems
Imports galvolin.bu.dms.Data.FileSystem

Namespace Data.DataSources

    Friend Class SQLDataSource4Ablage
        Inherits DMSDocumentSource_SQL_ArchivLW

        Private _FilterQueryResult As Boolean
        Private _sDMSArchivPath As String
        ''' <summary>
        ''' A single tracer is used by all instances, and each no-op override writes to it so the
        ''' skipped operations stay visible in the log.
        ''' </summary>
        Protected Shared _tracer As clsTraceNet = New clsTraceNet("SQL_4Ablage")

        Friend Sub New()
            MyBase.New()
            ' Query results start unfiltered; the property only stores this flag.
            Me.FilterQueryResult = False

            Me._sDMSArchivPath = Main.Settings.sDMSArchivPath
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Liefert eine Kopie der aktuellen Instanz
        ''' </summary>
        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New SQLDataSource4Ablage
        End Function

        ''' <summary>
        ''' Nothing is removed, yet True is returned so callers treat the delete as done.
        ''' </summary>
        Friend Overrides Function DeleteRecord(doc As DMSDocumentFields) As Boolean
            _tracer.logInfo("Datensatz wird nicht wirklich entfernt.")
            Return True
        End Function

        Friend Overrides Function PrepareForSaving(DMSDocumentFields As DMSDocumentFields) As Boolean
            Dim bRet = MyBase.PrepareForSaving(DMSDocumentFields)
            DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.ArchivLW

            Dim iArchivID = DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID)
            ' Or with &H8000 sets bit 15 and keeps every other bit, so &H5 becomes &H8005. An ID
            ' that already has the bit set stays unchanged.
            iArchivID = iArchivID Or &H8000 'ARCHIVLW Bit 15 setzen
            DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID) = iArchivID

            Return bRet
        End Function

        'weitere Funktionen als Dummy tarnen!
        Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer
            _tracer.logInfo("Notiz wird nicht wirklich gespeichert.")
            ' The note's current RecordID is returned in place of the ID a real save would yield.
            Return notiz.RecordID
        End Function

        Friend Overrides Function SaveVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, ByVal doc As DMSDocument) As Integer
            _tracer.logInfo("Verfuegung wird nicht wirklich gespeichert.")
            Return verfuegung.RecordID
        End Function

        Friend Overrides Sub DeleteNotiz(notiz As DMSDocumentNotiz, doc As DMSDocument)
            _tracer.logInfo("Notiz wird nicht wirklich entfernt.")
        End Sub

        Friend Overrides Sub DeleteVerfuegung(verfuegung As DMSDocumentVerfuegung, doc As DMSDocument)
            _tracer.logInfo("Verfuegung wird nicht wirklich entfernt.")
        End Sub

        Friend Overrides Function DeleteFolder(ByVal folderID As String) As Boolean
            _tracer.logInfo("Folder wird nicht wirklich entfernt.")
            Return True
        End Function

        Protected Overrides Sub DeleteSubFolders(ByVal folder As DMSDocumentFolder)
            _tracer.logInfo("SubFolder wird nicht wirklich entfernt.")
        End Sub

        Friend Overrides Function ChangeFolder(ByVal folder As DMSDocumentFolder) As Boolean
            _tracer.logInfo("Folder wird nicht wirklich aktualisiert.")
            Return True
        End Function

        Public Overrides Property FilterQueryResult() As Boolean
            Get
                Return _FilterQueryResult
            End Get
            Set(ByVal value As Boolean)
                _FilterQueryResult = value
            End Set
        End Property

#End Region

#Region "Private Functions"
        ''' <summary>
        ''' neu eintragen
        ''' </summary>
        Protected Overrides Function insertDataWithID(archivID As Integer) As Boolean
            ' Returns False for every archive ID and inserts nothing.
            Return False
        End Function

#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
