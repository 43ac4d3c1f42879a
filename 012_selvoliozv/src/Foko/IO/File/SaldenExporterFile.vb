' Provides the balance export operations by creating a new Db.SaldenExporterDb for each call and
' passing the call to it. Failures come back as a False result with a reason in the ByRef
' errorText. The database name is resolved once, from the pool directory, when the object is
' constructed. SaveSalden and DeleteSalden first check that this database exists; InitSalden
' passes the call on without that check.
Imports Selvolio.ZV.Akten
Imports selvolio.zv.Core

Namespace Foko.IO.File
Friend Class SaldenExporterFile
    Implements ISaldenExport

#Region "Fields"

    Private ReadOnly _databaseName As String

#End Region

#Region "Construction"

    ''' <summary>
    ''' The name is fixed for the lifetime of the instance, so a later change of pool directory is
    ''' not picked up.
    ''' </summary>
    Sub New()
        Dim poolPath = Utils.GetPoolDir()
        _databaseName = Db.Database.GetDataBaseName(poolPath)
    End Sub

#End Region

#Region "Implementation of ISaldenExport"

    Public Function InitSalden(ByRef errorText As String) As Boolean Implements ISaldenExport.InitSalden
        Dim saldenExporterDb As New Db.SaldenExporterDb()
        Return saldenExporterDb.InitSalden(errorText)
    End Function

    Public Function SaveSalden(salden As IEnumerable(Of Forderungskonto), ByRef errorText As String) As Boolean Implements ISaldenExport.SaveSalden
        Dim saldenExporterDb As New Db.SaldenExporterDb()
        If Not Db.Database.ExistsDatabase(_databaseName) Then
            errorText = "Die Datenbank ist nicht erreichbar."
            Return False
        End If
        Return saldenExporterDb.SaveSalden(salden, errorText)
    End Function

    Public Function DeleteSalden(daysBefore As Integer, ByRef errorText As String) As Boolean Implements ISaldenExport.DeleteSalden
        Dim saldenExporterDb As New Db.SaldenExporterDb()
        If Not Db.Database.ExistsDatabase(_databaseName) Then
            errorText = "Die Datenbank ist nicht erreichbar."
            Return False
        End If
        Return saldenExporterDb.DeleteSalden(daysBefore, errorText)
    End Function

#End Region
End Class
End Namespace
