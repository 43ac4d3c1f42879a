' Picks and builds the full-text search engine for a DMS archive, and reads or records which
' engine that archive is set up for. CreateInstance maps the engine kind to a Lucene engine, a SQL
' Server engine or a dummy engine, then sets the data path and command timeout on the result.
' GetFulltextConfig works out the engine kind from marker files in the archive subdirectory and
' from runtime setting 698. SetFulltextConfig writes those same markers. All three methods share
' the version file "volltext.ver".
Imports System.IO
Imports galvolin.common
Imports galvolin.common.out.Logging
Imports galvolin.bu.dms.Data.DataSources

Namespace Data.Fulltext
Public Class FulltextEngineFactory
  Private Shared _Tracer As New Tracer("FtFactory", galvolin.common.contracts.XPtraceAssemblyDebug.DMS)

  ''' <summary>
  ''' Passes no data source, so the SQL branch skips the version-file check and database
  ''' preparation.
  ''' </summary>
  Public Shared Function CreateInstance(engine As DMSSettings.VollTextsuche, fulltextPath As String) As IFullTextEngine
    Return CreateInstance(Nothing, engine, fulltextPath)
  End Function

  Friend Shared Function CreateInstance(ds As DMSDocumentDataSourceBase, engine As DMSSettings.VollTextsuche, fulltextPath As String) As IFullTextEngine
    _Tracer.funcIn("Engine={0}, Fulltextpath={1}", engine.ToString, fulltextPath)
    Dim eng As IFullTextEngine = Nothing
    Select Case engine
      Case DMSSettings.VollTextsuche.Lucene
        Try
          ' A constructor failure is reported through tools.ErrorMessage and not rethrown, so eng
          ' stays Nothing and the function returns Nothing.
          eng = New Global.Selvolio.EAkte.RALucene.FullTextLucene
        Catch ex As Exception
          tools.ErrorMessage(ex, True)
        End Try

      Case DMSSettings.VollTextsuche.SQL
        ' The SQL engine is allowed only when runtime setting 684 contains "#42439"; otherwise an
        ' InvalidOperationException is thrown.
        If ramain.RARuntime.Instance.RADat(684).Contains("#42439") Then
          If ds IsNot Nothing Then
            Dim Verstring As String = Path.Combine(Path.Combine(ds.DMSArchivPath, ds.DataArchivRelativeSubDir), "volltext.ver")
            ' PrepareDatabase runs unless the version file exists and holds exactly "3". A file
            ' holding "2", as written by SetFulltextConfig, still triggers preparation.
            If Not File.Exists(Verstring) OrElse File.ReadAllText(Verstring) <> "3" Then
              If Global.Selvolio.EAkte.Fulltext.SQLServer.SqlFulltextEngine.PrepareDatabase() Then
                eng = New Global.Selvolio.EAkte.Fulltext.SQLServer.SqlFulltextEngine
              Else
                Throw New galvolin.common.contracts.Exceptions.RADMSException("SQL Server: Volltexterweiterungen konnten nicht angelegt werden")
              End If
            Else
              eng = New Global.Selvolio.EAkte.Fulltext.SQLServer.SqlFulltextEngine
            End If
          Else
            eng = New Global.Selvolio.EAkte.Fulltext.SQLServer.SqlFulltextEngine
          End If
        Else
          Throw New InvalidOperationException("Um die SQL Server Volltextsuche zu verwenden, muss der Parameter 283 #42439 gesetzt sein")
        End If

      Case DMSSettings.VollTextsuche.Empty
        ' Returns early, so DataPath and CommandTimeout stay unset and funcOut is not traced.
        ' Kinds with no Case, such as Keine, leave eng as Nothing.
        Return New DummyFullTextEngine
    End Select
    If eng IsNot Nothing Then
      eng.DataPath = fulltextPath
      eng.CommandTimeout = Main.Settings.iCommandTimeout
    End If
    _Tracer.funcOut("Result={0}", eng?.GetType.ToString)
    Return eng
  End Function

  ''' <summary>
  ''' Liefert zur geöffneten DMS-Datenbank die Konfiguration der dort eingerichteten Volltextsuche.
  ''' </summary>
  ''' <returns>Vorhandene Konfiguration der Volltextsuche</returns>
  Friend Shared Function GetFulltextConfig(ds As DMSDocumentDataSourceBase) As DMSSettings.VollTextsuche
    ' Stays Keine whenever full-text search is switched off.
    Dim res As DMSSettings.VollTextsuche = DMSSettings.VollTextsuche.Keine
    If DMSSettings.VolltextSucheAktiviert Then
      Dim Verstring As String = Path.Combine(Path.Combine(ds.DMSArchivPath, ds.DataArchivRelativeSubDir), "volltext.ver")
      Dim FTIndexstartpath As String = Path.Combine(Path.Combine(ds.DMSArchivPath, ds.DataArchivRelativeSubDir), "ftidxstart")
      ' If the version file exists, setting 698 decides: containing "A" means SQL. If it is
      ' absent, an ftidxstart file whose text starts with "SQL" means SQL, and any other text
      ' means Lucene.
      If File.Exists(Verstring) Then
        If _
              ramain.RARuntime.Instance.RADat(698).Contains("A") Then
          res = DMSSettings.VollTextsuche.SQL
        Else
          res = DMSSettings.VollTextsuche.Lucene
        End If
      ElseIf File.Exists(FTIndexstartpath) Then
        If File.ReadAllText(FTIndexstartpath).StartsWith("SQL") Then
          res = DMSSettings.VollTextsuche.SQL
        Else
          res = DMSSettings.VollTextsuche.Lucene
        End If
      Else
        res = DMSSettings.VollTextsuche.Keine
      End If
      ' A detected engine that the data source does not support is reported as Keine.
      If res <> ds.SupportedFulltextEngine Then
        res = DMSSettings.VollTextsuche.Keine
      End If
    End If

    Return res
  End Function

  ''' <summary>
  ''' Keine only clears the activation flag and leaves the marker files and setting 698 as they are.
  ''' </summary>
  Friend Shared Sub SetFulltextConfig(ds As DMSDocumentDataSourceBase, engine As DMSSettings.VollTextsuche)
    Dim Verstring As String = Path.Combine(Path.Combine(ds.DMSArchivPath, ds.DataArchivRelativeSubDir), "volltext.ver")
    Select Case engine
      Case DMSSettings.VollTextsuche.Keine
        DMSSettings.VolltextSucheAktiviert = False
      Case DMSSettings.VollTextsuche.SQL
        DMSSettings.VolltextSucheAktiviert = True
        If Not ramain.RARuntime.Instance.RADat(698).Contains("A") Then
          ' Appends "A" once, which is the marker GetFulltextConfig reads to report SQL.
          ramain.RARuntime.Instance.RAWriteDatDollar(698, ramain.RARuntime.Instance.RADat(698) & "A")
        End If
        If Not File.Exists(Verstring) Then
          ' Written only when missing, so an existing version value is kept.
          File.WriteAllText(Verstring, "2")
        End If
      Case DMSSettings.VollTextsuche.Lucene
        DMSSettings.VolltextSucheAktiviert = True
        If Not File.Exists(Verstring) Then
          File.WriteAllText(Verstring, "2")
        End If
    End Select
  End Sub

End Class
End Namespace
