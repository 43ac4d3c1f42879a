Imports System.IO

' The suite's runtime (RARuntime) is one per process: test classes that set it up run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A fresh copy of the start's data folder (start/data) for a test to change.</summary>
Public Module TestData

    Public Function CopyOfStartData() As String
        Dim source = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "start", "data")
        Dim target = Path.Combine(Path.GetTempPath(), "enterprise-test-" & Guid.NewGuid().ToString("N"))
        For Each f In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            Dim dest = Path.Combine(target, f.Substring(source.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(dest))
            File.Copy(f, dest)
        Next
        Return target
    End Function
End Module
