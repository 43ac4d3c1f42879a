' Collects the ZvAktennummer values listed in the z files of a storage location. The files are
' found either directly in the pool's zvt directory or in the two-digit subdirectories of zvtneu.
' Every line that has the number format is parsed, and the Unterkonto taken from the file name is
' applied to all numbers from that file. Each file is read only when the caller's enumeration
' reaches it.
Imports System.Text.RegularExpressions
Imports Selvolio.ZV.Akten
Imports selvolio.zv.Core

Namespace Foko.IO.File
Module ZvAktennummernFinder
    ''' <summary>
    ''' Matches names such as 23z or 23z-12; the optional digits after the dash become the
    ''' Unterkonto.
    ''' </summary>
    Private Const _filePattern As String = "^(?<hunderter>\d\d)z(?<unterkonto>-(?<uknr>\d{1,2}))?$"
    Private Const _zvtneuDirectoryPattern As String = "\\\d\d$"
    ''' <summary>
    ''' Matches lines such as 123/19-2z or 45/21z*: a running number without a leading zero, a
    ''' two-digit year, an optional sub number, then z and an optional asterisk.
    ''' </summary>
    Private Const _zvNumberPattern As String = "^(?<running>[1-9]\d*)/(?<year>\d\d)(?<unterakte>-(?<unternummer>\d+))?z\*?$"

    Private ReadOnly _fileRegex As New Regex(_filePattern)
    Private ReadOnly _zvNumberRegex As New Regex(_zvNumberPattern)

    Public Function GetAllZvAktennummern(speicherort As ZvTypes.ZvDatenSpeicherOrtEnum) As IEnumerable(Of ZvAktennummer)
        Return GetAllZFiles(speicherort).SelectMany(Function(zFile) GetAllZvAktennummernFromFile(zFile))
    End Function

    Private Function GetAllZFiles(speicherort As ZvTypes.ZvDatenSpeicherOrtEnum) As IEnumerable(Of String)
        Select Case speicherort
            Case ZvTypes.ZvDatenSpeicherOrtEnum.ZVT
                Return GetAllZFilesZvt()
            Case ZvTypes.ZvDatenSpeicherOrtEnum.ZVTneu
                Return GetAllZFilesZvtNeu()
            Case Else
                ' Only ZVT and ZVTneu are handled here; any other location throws.
                Throw New ArgumentException($"{NameOf(speicherort)}={speicherort} not allowed in {NameOf(GetAllZFiles)}")
        End Select
    End Function

    Private Function GetAllZFilesZvtNeu() As IEnumerable(Of String)
        Dim zvtNeuDir = System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "zvtneu")
        Dim zDirPattern As New Regex(_zvtneuDirectoryPattern)


        ' The ?? wildcard only prefilters; the regex on the full path keeps only names of exactly
        ' two digits, so zvtneu\07 passes and zvtneu\ab does not.
        Return System.IO.Directory.EnumerateDirectories(zvtNeuDir, "??", System.IO.SearchOption.TopDirectoryOnly) _
            .Where(Function(p) zDirPattern.IsMatch(p)) _
            .SelectMany(Function(p) GetAllZFilesFromDirectory(p))

    End Function

    Private Function GetAllZFilesZvt() As IEnumerable(Of String)
        Return GetAllZFilesFromDirectory(System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "zvt"))
    End Function


    Private Function GetAllZFilesFromDirectory(dirToSearch As String) As IEnumerable(Of String)
        Return System.IO.Directory.EnumerateFiles(dirToSearch, "??z???") _
                   .Where(Function(fullPath) _fileRegex.IsMatch(System.IO.Path.GetFileName(fullPath)))
    End Function

    Private Function GetAllZvAktennummernFromFile(fullPath As String) As IEnumerable(Of ZvAktennummer)
        Dim fileNameMatch = _fileRegex.Match(System.IO.Path.GetFileName(fullPath))
        ' Empty when the file name has no dash suffix; 23z-2 gives 2.
        Dim unterkontoString = If(Not String.IsNullOrWhiteSpace(fileNameMatch.Groups("uknr").ToString()), fileNameMatch.Groups("uknr").ToString, "")

        Dim lines As String()
        Try
            lines = System.IO.File.ReadAllLines(fullPath)
        Catch ex As Exception
            Throw
        End Try

        ' Distinct drops numbers repeated within one file by ZvAktennummer equality; repeats
        ' across different files are kept.
        Return (From line In lines
               Select match = _zvNumberRegex.Match(line)
               Where match.Success
               Select GetZvAktennummerFromMatch(match, unterkontoString)).Distinct()
    End Function

    Private Function GetZvAktennummerFromMatch(numberMatch As Match, unterkontoString As String) As ZvAktennummer
        Dim laufendeNummer = Integer.Parse(numberMatch.Groups("running").ToString())
        Dim jahresnummer = Integer.Parse(numberMatch.Groups("year").ToString())
        ' A missing sub number becomes 0, so 123/19z yields running number 123 and sub number 0.
        Dim unternummer = If(String.IsNullOrWhiteSpace(numberMatch.Groups("unternummer").ToString()), 0, Integer.Parse(numberMatch.Groups("unternummer").ToString()))
        Return New ZvAktennummer(laufendeNummer, Aktennummer.AsFourDigitYear(jahresnummer), unternummer, unterkontoString)
    End Function

End Module
End Namespace
