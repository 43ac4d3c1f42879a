' Removes the document's database record and the archived files behind it. After an optional
' confirmation that defaults to No, the document is marked deleted. Inside one transaction its
' archived files are queued, the record is deleted and the change is committed. Every queued file
' that no other record shares is then removed, with no names excluded. Any failure is reported,
' rolled back and rethrown.
Namespace Data.Deleter
Friend Class DDRecordRemoveDeleter
    Inherits DDDeleter

    Private Shared _Tracer As New clsTraceNet("DDRecDel")

    Public Overrides ReadOnly Property Tracer() As clsTraceNet
        Get
            Return _Tracer
        End Get
    End Property

    Public Overrides Sub Delete(doc As DMSDocument)
        Tracer.funcIn()

        Dim bDo As Boolean = True
        If Me.AskBefore = True Then
            If MessageBox.Show("Soll der Datenbankeintrag zur Datei '" & doc.Dateiname & "' gelöscht werden?", "Druckdateien archivieren", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                bDo = False
            End If
        End If

        If bDo = True Then
            ' The Deleted flag is set before the transaction starts and stays set if the
            ' transaction fails.
            doc.Deleted = True

            doc.DataSource.BeginTransaction()
            Try
                If Not String.IsNullOrEmpty(doc.Dateiname) AndAlso doc.IstImArchiv(doc.Dateiname) Then
                    AddUnwantedFiles(doc.DataSource, doc.Dateiname, False)
                End If
                If Not String.IsNullOrEmpty(doc.DateinameDruck) AndAlso doc.IstImArchiv(doc.DateinameDruck) Then
                    AddUnwantedFiles(doc.DataSource, doc.DateinameDruck, True)
                End If
                doc.DataSource.DeleteRecord(doc)
                doc.DataSource.Commit()

                DeleteUnwantedFiles(doc, Nothing)
            Catch ex As Exception
                Tools.ErrorMessage(ex)
                Try
                    doc.DataSource.Rollback()
                Catch ex2 As Exception
                    Tools.ErrorMessage(ex2)
                    ' A failing rollback rethrows its own exception rather than the original one.
                    Throw
                End Try
                Throw
            End Try
        End If

        Tracer.funcOut()
    End Sub

End Class
End Namespace
