Imports galvolin.common.ramain
Imports galvolin.common.out

Namespace Data.GoZips
  ''' <summary>
  ''' Ergänzung um Abgelegte Akten aus DMS
  ''' </summary>
  <Obsolete("Bitte ansolut nbicht mehr verwenden")>
  Public Class GoAbgelegteAkten
    ''' <summary>
    ''' Flag, ob eine Akte in den "go\goabl"-Ordner gelegt werden muss, bevor Sie im DMS
    ''' gelöscht wird
    ''' </summary>
    Public Shared Property HasDeletedForAblageFlag(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal aktennummer As Aktennummer) As Boolean
      Get
        Return IO.File.Exists(GetFlagFilename(ds, aktennummer))
      End Get
      Set(ByVal value As Boolean)
        ' Writing True when the file already exists, or False when it is missing, changes nothing.
        Dim file As String = GetFlagFilename(ds, aktennummer)
        If IO.File.Exists(file) Then
          If value = False Then
            MyFile.KillFile(file, False)
          End If
        ElseIf value = True Then
          Dim directory As String = IO.Path.GetDirectoryName(file)

          If IO.Directory.Exists(directory) = False Then
            Try
              IO.Directory.CreateDirectory(directory)
            Catch
            End Try
          End If

          ' The Using block closes the new empty file at once, so only its presence remains.
          Using IO.File.Create(file)
          End Using
        End If
      End Set
    End Property

    Private Shared Function GetFlagFilename(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal aktennummer As Aktennummer) As String
      Dim path As String = ds.DMSArchivPath.CombinePath(ds.DataArchivRelativeSubDir).CombinePath("goabl")

      Dim fileFormat As String
      ' Leading blanks are trimmed, so an all-blank short pool counts as empty and no "pool~"
      ' prefix is written.
      Dim shortPool = Main.GetShortPool(aktennummer.PoolPath).TrimStart()
      If (aktennummer.UnterAkte > 0) Then
        If String.IsNullOrEmpty(shortPool) Then
          fileFormat = "go_{0}-{1}-{2}.flg"
        Else
          fileFormat = "go_{3}~{0}-{1}-{2}.flg"
        End If
      Else
        If String.IsNullOrEmpty(shortPool) Then
          fileFormat = "go_{0}-{1}.flg"
        Else
          fileFormat = "go_{3}~{0}-{1}.flg"
        End If
      End If

      ' Example: Nummer 15, Jahrgang2 7, UnterAkte 2 and short pool "A" give "go_A~15-7-2.flg".
      ' With UnterAkte 0 and no pool the name is "go_15-7.flg".
      Return path.CombinePath(String.Format(fileFormat, aktennummer.Nummer, aktennummer.Jahrgang2, aktennummer.UnterAkte, shortPool))
    End Function
  End Class
End Namespace
