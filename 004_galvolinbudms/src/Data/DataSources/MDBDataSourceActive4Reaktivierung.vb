' Provides a data source for reactivating documents from client MDB files, adding archive-drive
' handling on top of the MDB export source. File writes go through a transaction-based file object
' exposed as IoFile. The transaction overrides drive that object in step with the base
' transaction, so file work belongs between BeginTransaction and Commit or Rollback. Archive
' checks fall back from the base test to a filename pattern test. DD and text documents are copied
' to an absolute destination whose folder is created on demand.
Imports galvolin.bu.dms.Data.FileSystem

Namespace Data.DataSources

    ''' <summary>
    ''' DMS-ActiveDB-Datasource für Dokumente aus Mandate-MDBs.
    ''' </summary>
    Friend Class MDBDataSourceActive4Reaktivierung
        Inherits DMSDocumentSource_GoExport2MDB

        ''' <summary>
        ''' Created once per instance and used by IoFile and the three transaction methods;
        ''' directory operations still use the base IoDirectory.
        ''' </summary>
        Private _transBasedFile As TransactionBasedFileOP

        Public Sub New()
            _transBasedFile = New TransactionBasedFileOP
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Liefert eine Kopie der aktuellen Instanz
        ''' </summary>
        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New MDBDataSourceActive4Reaktivierung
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

#End Region

#Region "Funktionen"

        Friend Overrides Function IstImArchiv(sFile As String) As Boolean
            ' The base result wins, and the DD pattern is tried only when the base says no. That
            ' test strips any #arc# prefix, lowercases the name and matches its tail, so
            ' "D1\12345.TIF" becomes "d1\12345.tif" and counts as archived.
            Dim bIstEinArchivDruck = MyBase.IstImArchiv(sFile)
            If (bIstEinArchivDruck = False) Then
                bIstEinArchivDruck = ArchivLWHelper.isDDFileInArchiv(sFile, Me.DMSArchivPath)
            End If
            Return bIstEinArchivDruck
        End Function

        Friend Overrides Function IstImArchiv(sFile As String, bCheckForPath_PoolAR As Boolean) As Boolean
            Dim bIstEinArchivDruck = MyBase.IstImArchiv(sFile, bCheckForPath_PoolAR)
            If (bIstEinArchivDruck = False) Then
                bIstEinArchivDruck = ArchivLWHelper.isDDFileInArchiv(sFile, Me.DMSArchivPath)
            End If
            Return bIstEinArchivDruck
        End Function

        Protected Overrides Function ReplaceARFile(doc As DMSDocumentFields, sFilename As String, sDestARFile As String) As String
            ' The destination is resolved to an absolute path and its folder is created first, so
            ' the base copy never targets a missing directory.
            Dim sDestDDDatei = GetFilePath(sDestARFile, , True)
            Dim sPath = System.IO.Path.GetDirectoryName(sDestDDDatei)
            If Not Me.IoDirectory.Exists(sPath) Then
                Me.IoDirectory.CreateDirectory(sPath)
            End If

            Return MyBase.ReplaceARFile(doc, sFilename, sDestDDDatei)
        End Function

        Friend Overrides Function ReplaceARFileAndCrypt(doc As galvolin.bu.dms.Data.DMSDocumentFields, sFilename As String, sDestARFile As String) As String
            Dim sTmpFile As String
            ' DD and text documents take this class's plain replace path instead of the base
            ' encrypting variant.
            If (doc.IsQuelleDDOrText) Then
                sTmpFile = ReplaceARFile(doc, sFilename, sDestARFile)
            Else
                sTmpFile = MyBase.ReplaceARFileAndCrypt(doc, sFilename, sDestARFile)
            End If
            Return sTmpFile
        End Function

#End Region

#Region "Trans-Handling"

        ''' <summary>
        ''' The base transaction opens before the file transaction, and Commit and Rollback follow
        ''' the same order.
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


    End Class

End Namespace
