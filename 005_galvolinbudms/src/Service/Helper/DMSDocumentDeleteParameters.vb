' Serializable bundle of record IDs, a numeric delete mode and an ask-first flag for deleting
' documents.
Imports galvolin.bu.dms.Service

Namespace Service.Helper
    <Serializable>
    Public Class DMSDocumentDeleteParameters
        Public Property RecordIDs As Integer()
        Public Property DeleteMode As Integer
        Public Property AskBeforeDelete As Boolean

    End Class

End Namespace
