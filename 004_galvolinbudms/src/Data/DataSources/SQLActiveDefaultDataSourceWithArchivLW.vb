' Serves the active SQL database when documents may be moved to the archive drive, and keeps
' outsourced records out of it. Filenames with the #arc# prefix are treated as archived and are
' resolved against the archive root read at construction. New or existing archive filenames of
' documents marked ArchivLW get that prefix. While lists load, an event handler cancels every
' document whose Ausgelagert value is nonzero, and Load empties such a document and reports zero
' rows. Before saving, the document is marked as not outsourced and its outsourcing bit is
' cleared.
Namespace Data.DataSources
    ''' <summary>
    ''' SQL-Datasource-Variante für die ActiveDB zur Verwendung mit Archiv-LW. Handling mit .Ausgelagert = ArchivLW
    ''' </summary>
    Friend Class SQLActiveDefaultDataSourceWithArchivLW : Inherits DMSDocumentSource_SQL

        ''' <summary>
        ''' The archive root is read from DMSSettings once at construction, and only prefixed
        ''' filenames use it.
        ''' </summary>
        Private _sDMSArchivPath As String

        Public Sub New()
            MyBase.New()

            Me._sDMSArchivPath = galvolin.bu.dms.DMSSettings.ArchivRootPath
        End Sub

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New SQLActiveDefaultDataSourceWithArchivLW
        End Function
        ''' <summary>
        ''' Liefert eine Kopie der aktuellen Instanz
        ''' </summary>
        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Friend Overrides Function GetFilePath(sFilename As String, Optional sPoolPath As String = "", Optional bAbsolutPath As Boolean = False, Optional sAlternativeDMSArchivePath As String = "") As String
            Dim sTemp As String

            ' The prefix test lowercases only the file part, so "D1\#ARC#12345.TIF" counts too.
            ' Such names pass the archive root to another base overload, both as a path and as the
            ' alternative archive path.
            If (ArchivLWHelper.istAusgelagerteDatei(sFilename) = True) Then
                sAlternativeDMSArchivePath = Me._sDMSArchivPath
                sTemp = MyBase.GetFilePath(sFilename, Me._sDMSArchivPath, sPoolPath, bAbsolutPath, sAlternativeDMSArchivePath)
            Else
                sTemp = MyBase.GetFilePath(sFilename, sPoolPath, bAbsolutPath, sAlternativeDMSArchivePath)
            End If

            Return sTemp
        End Function

        Friend Overrides Function GetNewArchivFile(doc As DMSDocumentFields, sDateiname As String) As String
            Dim sTemp = MyBase.GetNewArchivFile(doc, sDateiname)
            ' renameFileToArchivLW leaves names that already carry the prefix unchanged. So
            ' "d1\12345.tif" becomes "d1\#arc#12345.tif" once and never gets a doubled prefix.
            If (doc.Ausgelagert = DMSDocumentFields.Auslagerungstyp.ArchivLW) Then
                sTemp = ArchivLWHelper.renameFileToArchivLW(sTemp)
            End If
            Return sTemp
        End Function

        Friend Overrides Function GetSomeExistingARFilename(doc As DMSDocumentFields, forMainFile As Boolean) As String
            Dim sTemp = MyBase.GetSomeExistingARFilename(doc, forMainFile)
            If (doc.Ausgelagert = DMSDocumentFields.Auslagerungstyp.ArchivLW) Then
                sTemp = ArchivLWHelper.renameFileToArchivLW(sTemp)
            End If
            Return sTemp
        End Function

        Friend Overrides Function IstImArchiv(sFile As String) As Boolean
            ' A prefixed name counts as archived without asking the base; every other name falls
            ' back to the base check.
            Dim bIstEinArchivLW As Boolean = ArchivLWHelper.istAusgelagerteDatei(sFile)
            If (bIstEinArchivLW = False) Then
                bIstEinArchivLW = MyBase.IstImArchiv(sFile)
            End If

            Return bIstEinArchivLW
        End Function

        Friend Overrides Function IstImArchiv(sFile As String, bCheckForPath_PoolAR As Boolean) As Boolean
            Dim bIstEinArchivLW As Boolean = ArchivLWHelper.istAusgelagerteDatei(sFile)
            If (bIstEinArchivLW = False) Then
                bIstEinArchivLW = MyBase.IstImArchiv(sFile, bCheckForPath_PoolAR)
            End If

            Return bIstEinArchivLW
        End Function

        Protected Friend Overrides Function tblElo_Aktenarchiv_GetData(Cmd As System.Data.Common.DbCommand, filter As HBCG.ISearchFilter(Of DMSDocumentFields), RetList As DMSDocumentListBase) As Integer
            Dim iRowRet As Integer = 0
            Try
                ' The handler is removed in Finally, so it never stays attached to the caller's
                ' list, even when loading throws. The exception is logged and rethrown.
                AddHandler RetList.BeforeDMSDocumentAdded, AddressOf Me._checkIfDocumentInActiveDB

                iRowRet = MyBase.tblElo_Aktenarchiv_GetData(Cmd, filter, RetList)
            Catch ex As Exception
                Tracer.logErr(ex)
                Throw
            Finally
                RemoveHandler RetList.BeforeDMSDocumentAdded, AddressOf Me._checkIfDocumentInActiveDB
            End Try

            Return iRowRet
        End Function

        Private Sub _checkIfDocumentInActiveDB(ByVal sender As Object, ByVal e As DMSDocumentChangedEventArgs)
            Dim doc As DMSDocumentFields = e.Document
            ' Any outsourcing type other than zero cancels the add, so only documents still held
            ' in the active database reach the list.
            e.Cancel = (CByte(doc.Ausgelagert) <> 0)
        End Sub

        ''' <summary>
        ''' Laden eines Dokumentes. Ausgelagerte Dokumente werden nicht geladen.
        ''' </summary>
        Friend Overrides Function Load(iRecordID As Integer, DMSDocumentFields As DMSDocumentFields) As Integer
            Dim iRows = MyBase.Load(iRecordID, DMSDocumentFields)

            'das gerade wiedergebrachte Dokument wurde ausgelagert. 
            'Es darf daher nicht in der AKTIVEN datenbank verwendet werden!!
            If (CByte(DMSDocumentFields.Ausgelagert) <> 0) Then
                ' Reset plus zero rows makes an outsourced record look like one that was not
                ' found.
                DMSDocumentFields.Reset()
                iRows = 0
            End If

            Return iRows
        End Function

        ''' <summary>
        ''' Austragen des Kennzeichens für die ARCHIV-Extension aus der DID.
        ''' </summary>
        Friend Overrides Function PrepareForSaving(DMSDocumentFields As DMSDocumentFields) As Boolean
            Dim bRet = MyBase.PrepareForSaving(DMSDocumentFields)
            DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.Keine

            Dim iArchivID = DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID)
            ' The mask clears only bit 16 of the archive ID and keeps every other bit, so &H18005
            ' becomes &H8005.
            iArchivID = iArchivID And &HFFFFFFFFFFFEFFFFL  'Auslagerungskennzeichen löschen
            DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID) = iArchivID

            Return bRet
        End Function


        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
