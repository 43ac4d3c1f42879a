' Compacts one fixed Jet database file through its data source, with no check of the outcome.
Imports galvolin.bu.dms.data.datasources
Imports galvolin.bu.dms.data.maintainance.mdb


Namespace Test

Public Class Data
  Public Sub Jet_CompactDatabase()
    ' Using disposes the data source even if Execute throws.
    Using ds As New DMSDocumentSource_MDB
      ds.DatabaseName = "E:\Kunde\aarchiv - Kopie.mdb_kaputt"
      Dim c As New JetCompactDatabase(ds)
      c.Execute()
    End Using
  End Sub
End Class

End Namespace
