' Maintenance job that reuses CheckIndexes, setting ForceIndexNewCreation to True in its
' constructor, and reports its own name and display name.
Imports galvolin.bu.dms.Data.DataSources.SQL

Namespace Data.Maintainance.SQL
  <JobNameAttribute("CreateIndexes")>
  Class CreateIndexes
    Inherits CheckIndexes

    Friend Const _NAME As String = "CreateIndexes"

    Public Sub New(ds As DMSDocumentSource_SQL)
      MyBase.New(ds)
      ForceIndexNewCreation = True
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
      Get
        Return "Datenbank Indizes neu erstellen"
      End Get
    End Property

    Public Overrides ReadOnly Property Name As String
      Get
        Return _NAME
      End Get
    End Property

  End Class

End Namespace
