' Deferred document and Notiz operations that a data source has written as job files are carried
' out here when their Invoke runs. Each callback's ID names its target from the record ids it
' carries. Each Invoke first checks that its job file still exists and hands it to AddFile2Delete.
' It then holds the document lock from Tools.LockDocument while a DMSDocument or DMSDocumentNotiz
' does the actual work. The lock is released in a Finally, so a Delete or Save that throws still
' unlocks the document.
Imports System.IO
Imports System.Xml.Serialization
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.contracts

Namespace Data

    ''' <summary>A deferred delete of a document: DMSDocument.Delete writes it where the data source asks for callbacks.</summary>
    <Serializable> Public Class DMSDocumentDeleteCallBack
        Inherits DMSDocumentCallBack

        ''' <summary>
        ''' Both properties are serialized with the callback and passed unchanged to
        ''' DMSDocument.Delete when the job runs.
        ''' </summary>
        Public Property bAskBeforeDel As Boolean
        Public Property DeleteMode As DMSDocument.DeleteMode

        <XmlIgnore> Public Overrides ReadOnly Property ID As String
            Get
                If Me.DMSDocumentFields Is Nothing Then Return Nothing
                ' With RecordID 42 the ID is "42.delete"; the non-numeric suffix keeps it apart
                ' from Notiz callback IDs such as "42.7".
                Return $"{Me.DMSDocumentFields.RecordID}.delete"
            End Get
        End Property

        Public Overrides Function Invoke() As Boolean
            Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Normal, NameOf(Invoke), $"{NameOf(DMSDocumentDeleteCallBack)}: {Path.GetFileNameWithoutExtension(Me.FileName)}")
            ' A FileName of Nothing skips both the existence check and AddFile2Delete, so a
            ' callback without a job file still deletes; a named file that no longer exists makes
            ' Invoke return False without touching the document.
            If Me.FileName IsNot Nothing AndAlso Not File.Exists(Me.FileName) Then Return False
            If Me.FileName IsNot Nothing Then Me.AddFile2Delete(Me.FileName)
            ' The lock is taken on the RecordID before the DMSDocument is built, and the document
            ' is disposed inside the Try, so it is gone before the lock is released.
            Dim td = Tools.LockDocument(Me.DMSDocumentFields.RecordID, 0)
            Try
                Using doc As New DMSDocument(Me.DMSDocumentFields)
                    Return doc.Delete(Me.DeleteMode, Me.bAskBeforeDel)
                End Using
            Finally
                Tools.UnlockDocument(td)
            End Try
        End Function

    End Class

    ''' <summary>A deferred save of a Notiz, read back from its job file by DMSDocumentNotizSaveCallBackFactory.</summary>
    <Serializable> Friend Class DMSDocumentNotizSaveCallBack
        Inherits DataSourceCallBack

        Public Property DMSDocumentNotizFields As DMSDocumentNotizFields

        <XmlIgnore> Public Overrides ReadOnly Property ID As String
            Get
                If Me.DMSDocumentNotizFields Is Nothing Then Return Nothing
                ' For DMSDocumentRecordID 42 and RecordID 7 the ID is "42.7"; an unsaved Notiz
                ' (RecordID 0 or less) gets a new GUID on every read, so its ID differs each time
                ' it is asked for.
                Return $"{Me.DMSDocumentNotizFields.DMSDocumentRecordID}.{If(Me.DMSDocumentNotizFields.RecordID > 0, Me.DMSDocumentNotizFields.RecordID.ToString, Guid.NewGuid.ToString)}"
            End Get
        End Property

        Public Overrides Function Invoke() As Boolean
            ' Unlike the document delete, a job file is required here: a missing file makes Invoke
            ' return False before the Notiz is built.
            If File.Exists(Me.FileName) = False Then Return False
            Me.AddFile2Delete(Me.FileName)
            Using notiz As New DMSDocumentNotiz(Me.DMSDocumentNotizFields)
                ' The lock is on the parent document's record id, not on the Notiz, so Notiz work
                ' takes the same lock as work on the document itself.
                Dim td = Tools.LockDocument(notiz.DMSDocumentRecordID, 0)
                Try
                    ' The result of Save counts as success only when it is greater than 0.
                    Return notiz.Save() > 0
                Finally
                    Tools.UnlockDocument(td)
                End Try
            End Using
        End Function

    End Class

    ''' <summary>A deferred delete of a Notiz, read back from its job file by DMSDocumentNotizDeleteCallBackFactory.</summary>
    <Serializable> Friend Class DMSDocumentNotizDeleteCallBack
        Inherits DataSourceCallBack

        Public Property DMSDocumentNotizFields As DMSDocumentNotizFields

        <XmlIgnore> Public Overrides ReadOnly Property ID As String
            Get
                If Me.DMSDocumentNotizFields Is Nothing Then Return Nothing
                Return $"{Me.DMSDocumentNotizFields.DMSDocumentRecordID}.{Me.DMSDocumentNotizFields.RecordID}"
            End Get
        End Property

        Public Overrides Function Invoke() As Boolean
            If File.Exists(Me.FileName) = False Then Return False
            Me.AddFile2Delete(Me.FileName)
            Using notiz As New DMSDocumentNotiz(Me.DMSDocumentNotizFields)
                Dim td = Tools.LockDocument(notiz.DMSDocumentRecordID, 0)
                Try
                    Return notiz.Delete()
                Finally
                    Tools.UnlockDocument(td)
                End Try
            End Using
        End Function

    End Class

End Namespace
