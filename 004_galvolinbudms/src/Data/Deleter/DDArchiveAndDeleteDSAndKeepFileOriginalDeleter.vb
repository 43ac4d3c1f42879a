' Deleter that queues the document's already archived files for removal before the base archiving
' step. It queues every unwanted-extension variant of Dateiname and DateinameDruck exactly as
' named. The base Delete then removes the queued files that no other record shares, leaving out
' both of the document's own names.
Namespace Data.Deleter
Friend Class DDArchiveAndDeleteDSAndKeepFileOriginalDeleter
    Inherits DDDeleter

    Private Shared _Tracer As New clsTraceNet("DDArc&DelDS&KeepOrgFile")

    Public Overrides ReadOnly Property Tracer() As clsTraceNet
        Get
            Return _Tracer
        End Get
    End Property

    Protected Overrides Sub Archive(doc As DMSDocument)
        If Not String.IsNullOrEmpty(doc.Dateiname) AndAlso doc.IstImArchiv(doc.Dateiname) Then
            AddUnwantedFiles(doc.DataSource, doc.Dateiname, False)
        End If
        If Not String.IsNullOrEmpty(doc.DateinameDruck) AndAlso doc.IstImArchiv(doc.DateinameDruck) Then
            AddUnwantedFiles(doc.DataSource, doc.DateinameDruck, True)
        End If

        MyBase.Archive(doc)
    End Sub
End Class
End Namespace
