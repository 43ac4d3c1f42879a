''' <summary>
''' Contract for a model with a file number, a document list and a current document number.
''' </summary>
Public Interface IModel
    Property AktenNummer() As galvolin.bu.dms.Data.Aktennummer
    Property Documents() As galvolin.bu.dms.Data.DMSDocumentList
    Property DocumentNummer() As Integer
    Function AppendDocuments(ByRef dmsDocumentList As galvolin.bu.dms.Data.DMSDocumentList) As Integer

End Interface
