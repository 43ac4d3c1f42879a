' Deleter that only supplies its own tracer and otherwise inherits all DMSDocumentDeleter
' behaviour unchanged.
Namespace Data.Deleter
Friend Class DDFileAndRecordDeleter
    Inherits DMSDocumentDeleter

    Private Shared _Tracer As New clsTraceNet("DDFile&RecDel")

    Public Overrides ReadOnly Property Tracer() As clsTraceNet
        Get
            Return _Tracer
        End Get
    End Property

End Class
End Namespace
