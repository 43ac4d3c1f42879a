' Covers three separate helpers: loggers that each write to their own file, unique file names in a
' folder, and the rule for which OCR engines may be used. The loggers' output is read only after
' their log4net repositories are shut down.
Imports System.IO
Imports galvolin.common.out
Imports Xunit

''' <summary>Tests of 019_galvolincommonout: log files through the embedded log4net template, unique file names, the OCR engine rule.</summary>
Public Class Part019Tests

    Private Shared ReadOnly Dir As String = CopyOfStartData()

    <Fact>
    Public Sub Logger_WritesLevelAndTextIntoItsOwnFile()
        Dim first As New Logging.Logger(Path.Combine(Dir, "log", "one.log"))
        Dim second As New Logging.Logger(Path.Combine(Dir, "log", "two.log"))
        ' The arguments fill the format placeholders, so the file holds the finished text.
        first.LogWarning("Drucker {0} fehlt", "HP")
        second.LogInfo("nur hier")
        first.Flush()
        second.Flush()
        ' Each logger's repository is found by its file name; shutting it down closes its
        ' appenders, so the text is on disk before the file is read.
        log4net.LogManager.GetRepository(first.LogFilename).Shutdown()
        log4net.LogManager.GetRepository(second.LogFilename).Shutdown()
        Dim one = File.ReadAllText(first.LogFilename)
        Assert.Contains("WARN", one)
        Assert.Contains("Drucker HP fehlt", one)
        Assert.DoesNotContain("nur hier", one)
        Assert.Contains("nur hier", File.ReadAllText(second.LogFilename))
    End Sub

    <Fact>
    Public Sub UniqueFilename_CountsUpPastTakenNames()
        Dim d = Path.Combine(Dir, "unique")
        Directory.CreateDirectory(d)
        ' In an empty folder the plain name is free.
        Assert.Equal(Path.Combine(d, "brief.pdf"), General.FileSystem.MakeUniqueFilename(d, "brief", ".pdf"))
        File.WriteAllText(Path.Combine(d, "brief.pdf"), "")
        File.WriteAllText(Path.Combine(d, "brief (1).pdf"), "")
        ' With brief.pdf and brief (1).pdf taken, counting goes on to (2).
        Assert.Equal(Path.Combine(d, "brief (2).pdf"), General.FileSystem.MakeUniqueFilename(d, "brief", ".pdf"))
    End Sub

    <Fact>
    Public Sub OcrEngine_OmniPageOnlyForRegisteredUsers()
        Assert.True(New OcrEngineInfo("tesseract", True, "5", Nothing).mayBeUsedOnAP)
        ' OmniPage is refused with the same second argument that lets tesseract through.
        Assert.False(New OcrEngineInfo("OmniPage", True, "20", Nothing).mayBeUsedOnAP)
    End Sub
End Class
