' Generic base for document lists whose type parameter must derive from DMSDocumentFields and have
' a parameterless constructor; both constructors only forward to the non-generic base.
Namespace Data
Public MustInherit Class DMSDocumentListBase(Of TDMSDocumentFields As {New, Data.DMSDocumentFields})
    Inherits DMSDocumentListBase

#Region " Constructor "

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal DataSource As Data.DataSources.DMSDocumentDataSourceBase)
        MyBase.New(DataSource)
    End Sub

#End Region

End Class
End Namespace
