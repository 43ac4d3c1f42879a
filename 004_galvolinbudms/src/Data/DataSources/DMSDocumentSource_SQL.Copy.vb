Imports System.ComponentModel
Imports System.Data.Common

Namespace Data.DataSources
    Partial Friend Class DMSDocumentSource_SQL

        ''' <summary>The text ids (IDNodeText) of the folder rows a folder copy has passed; the text rows are copied after the folders.</summary>
        Private _folderTextIDs As List(Of Integer)

        ''' <summary>Raised while a copy waits for the target's system lock; Cancel stops the wait.</summary>
        Public Event WaitingForLock As CancelEventHandler

        Protected Overridable Sub OnWaitingForLock(sender As Object, e As CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
        End Sub

        ''' <summary>Each Verfügung/Notiz row copied reports the progress of its table; a cancel there stops the copy.</summary>
        Private Sub OnRowToBeCopied_ForVerfNote(sender As Object, e As ReaderEventArgs)
            OnProgress(e)
        End Sub

        ''' <summary>Each folder row copied adds its text id once, so that its text row follows.</summary>
        Private Sub OnRowToBeCopied_ForFolders(sender As Object, e As ReaderEventArgs)
            Dim value = e.Reader("IDNodeText")
            If _folderTextIDs Is Nothing OrElse value Is Nothing OrElse IsDBNull(value) Then Return
            Dim id = CInt(value)
            If Not _folderTextIDs.Contains(id) Then _folderTextIDs.Add(id)
            OnProgress(e)
        End Sub

        Partial Friend Class ReaderEventArgs
            ''' <summary>The document of the current row of Reader, read as the source reads its records.</summary>
            Public Function GetDMSDocument(ds As DMSDocumentSource_SQL, akte As Aktennummer) As DMSDocumentFields
                Dim doc As New DMSDocumentFields With {.Akte = akte}
                ds.Fill(CType(Reader, DbDataReader), doc)
                Return doc
            End Function
        End Class
    End Class
End Namespace
