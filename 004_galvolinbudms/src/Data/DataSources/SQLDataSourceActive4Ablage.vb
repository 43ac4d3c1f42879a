' Serves the active SQL database during storage. It combines its base's archive-drive handling
' with a transaction-based file object and with logged no-ops for deletes, notes, dispositions and
' folder changes. Saving marks each document as not outsourced and clears bit 15 of its archive
' ID, the bit the storage SQL source sets. BeginTransaction, Commit and Rollback act first on the
' base and then on the file object, so file work done through IoFile belongs between
' BeginTransaction and Commit or Rollback.
Imports galvolin.bu.dms.Data.FileSystem

Namespace Data.DataSources

    Friend Class SQLDataSourceActive4Ablage
        Inherits SQLActiveDefaultDataSourceWithArchivLW

        ''' <summary>
        ''' Owned by this instance, returned as IoFile and driven by the transaction methods;
        ''' directory operations still come from the base.
        ''' </summary>
        Private _transBasedFile As TransactionBasedFileOP

        ''' <summary>
        ''' A single tracer is used by all instances for the no-op overrides.
        ''' </summary>
        Protected Shared _tracer As clsTraceNet = New clsTraceNet("SQL_Active4Ablage")

        Public Sub New()
            MyBase.New()

            Me._transBasedFile = New TransactionBasedFileOP
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Liefert eine Kopie der aktuellen Instanz
        ''' </summary>
        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New SQLDataSourceActive4Ablage
        End Function

        Friend Overrides ReadOnly Property IoFile As IFile
            Get
                Return Me._transBasedFile
            End Get
        End Property

        Friend Overrides ReadOnly Property IoDirectory As IDirectory
            Get
                Return MyBase.IoDirectory
            End Get
        End Property

        Friend Overrides Function DeleteRecord(doc As DMSDocumentFields) As Boolean
            ' Reports success without touching the record, so the caller proceeds as after a real
            ' delete.
            _tracer.logInfo("Datensatz wird nicht wirklich entfernt.")
            Return True
        End Function

        Friend Overrides Function PrepareForSaving(DMSDocumentFields As DMSDocumentFields) As Boolean
            Dim bRet = MyBase.PrepareForSaving(DMSDocumentFields)
            ' The base has already set Keine and cleared bit 16; this override additionally clears
            ' bit 15.
            DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.Keine

            Dim iArchivID = DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID)
            ' The mask keeps every bit except bit 15, so &H8005 becomes &H5. Together with the
            ' base step, bits 15 and 16 both end up cleared.
            iArchivID = iArchivID And &HFFFFFFFFFFFF7FFFL  'Auslagerungskennzeichen löschen
            DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID) = iArchivID

            Return bRet
        End Function

        'weitere Funktionen als Dummy tarnen!
        Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer
            _tracer.logInfo("Notiz wird nicht wirklich gespeichert.")
            ' Hands back the note's current RecordID as if it had been saved.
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

#End Region

#Region "Trans-Handling"

        ''' <summary>
        ''' The base transaction opens first, then the file transaction, and Commit and Rollback
        ''' keep that order.
        ''' </summary>
        Public Overrides Sub BeginTransaction()
            MyBase.BeginTransaction()
            Me._transBasedFile.BeginTransaction()
        End Sub

        Public Overrides Sub Commit()
            MyBase.Commit()
            Me._transBasedFile.Commit()
        End Sub

        Public Overrides Sub Rollback()
            MyBase.Rollback()
            Me._transBasedFile.Rollback()
        End Sub

#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
