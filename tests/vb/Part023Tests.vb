Imports System.IO
Imports galvolin.common.resource
Imports Xunit

''' <summary>Tests of 023_galvolincommonresource: clsResource.CreateMDB writes the embedded template.</summary>
Public Class Part023Tests

    ''' <summary>The template's bytes, or Nothing where the part is built without one (see README).</summary>
    Private Shared Function Template() As Byte()
        Using s = GetType(clsResource).Assembly.GetManifestResourceStream("galvolin.common.resource.vorlage.mdb")
            If s Is Nothing Then Return Nothing
            Dim m As New MemoryStream()
            s.CopyTo(m)
            Return m.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub CreateMDB_ReplacesTheTargetWithTheTemplate()
        Dim target = Path.Combine(Path.GetTempPath(), "p023-" & Guid.NewGuid().ToString("N") & ".mdb")
        File.WriteAllText(target, "an older database")
        Dim expected = Template()
        Dim ok = clsResource.CreateMDB(target)
        Assert.Equal(expected IsNot Nothing, ok)
        If expected Is Nothing Then
            ' Without a template the target is still opened for writing first, and so emptied
            ' (and left open: FileInfo reads its size without opening it).
            Assert.Equal(0L, New FileInfo(target).Length)
        Else
            Assert.Equal(expected, File.ReadAllBytes(target))
        End If
        File.Delete(target)
    End Sub

    <Fact>
    Public Sub CreateMDB_UnwritablePath_ReturnsFalse()
        Dim target = Path.Combine(Path.GetTempPath(), "p023-" & Guid.NewGuid().ToString("N"), "missing", "wdm.mdb")
        Assert.False(clsResource.CreateMDB(target))
        Assert.False(File.Exists(target))
    End Sub
End Class
