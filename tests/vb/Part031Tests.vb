Imports System.IO
Imports galvolin.common.ramain
Imports Selvolio.Central.Ui.Dialogs
Imports Xunit

''' <summary>Tests of 031_SelvolioCentralUiDialogs: the VB6 bridge's settings and the hint's "do not show again" state.
''' The windows are WPF, which Mono lacks: a dialog that gets as far as its window fails there.</summary>
Public Class Part031Tests

    ''' <summary>The user's folder (dat\Benutzer\1) of a copy of start/data, on which the runtime is started as the program does.</summary>
    Private Shared ReadOnly UserDir As String

    Shared Sub New()
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        For Each v In {"DatPath=dat", "NetRAPath=dat", "ExePath=exe", "ExeRA=exe"}
            reg.WriteUserInformationString("Global", v.Split("="c)(0), Path.Combine(ra, v.Split("="c)(1)))
        Next
        reg.WriteUserInformationString("Global", "BenutzerNummer", "1")
        RARuntime.Instance.RARefresh()
        Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini())
        UserDir = Path.Combine(ra, "dat", "Benutzer", "1")
    End Sub

    <Fact>
    Public Sub SetProperty_FillsTheDialogSettings()
        Dim com As New RADialogsCom()
        com.SetProperty("Title", "Frage")
        com.SetProperty("THEME", "Mobile")
        com.SetProperty("windowrect", "-1,-1,400,300")
        com.SetProperty("CheckboxKey", "K1")
        Assert.Equal("Frage", SharedProperties.Title)
        Assert.Equal(DialogThemes.Mobile, SharedProperties.Theme)
        Assert.True(Double.IsNaN(SharedProperties.WindowRect.X))
        Assert.Equal(400.0, SharedProperties.WindowRect.Width)
        Assert.Equal("K1", SharedProperties.CheckboxKey)
        ' A rectangle needs four parts; any other count leaves the one before.
        com.SetProperty("windowrect", "1,2,3")
        Assert.Equal(300.0, SharedProperties.WindowRect.Height)
    End Sub

    ''' <summary>Writes a hint state file of the user and points the dialogs at it (each test its own: the runtime's
    ''' INI reader keeps a file until its time stamp changes).</summary>
    Private Shared Sub HintState(name As String, content As String)
        File.WriteAllText(Path.Combine(UserDir, name), content)
        SharedProperties.IniFile = name
    End Sub

    <Fact>
    Public Sub Hint_MarkedNotToShowAgain_IsSkippedWithoutWindow()
        HintState("Hints-a.ini", "[Hinweis]" & vbCrLf & "Gelesen=J" & vbCrLf)
        Assert.Equal(DialogButtons.OK, HintDialog.Show("Text", "Hinweis", "Gelesen"))
        ' A hint not marked goes on to its window, which needs WPF.
        Assert.ThrowsAny(Of Exception)(Function() HintDialog.Show("Text", "Hinweis", "Neu"))
    End Sub

    <Fact>
    Public Sub Hint_WithInterval_IsSkippedOnlyUntilTheResubmissionDate()
        HintState("Hints-b.ini", "[Hinweis]" & vbCrLf & "Alt=J" & vbCrLf & "Frueh=J" & vbCrLf &
                  "[Wiedervorlage]" & vbCrLf & "Alt=01.01.2000" & vbCrLf & "Frueh=01.01.2999" & vbCrLf)
        ' Without the switch the mark holds whatever the date.
        Assert.Equal(DialogButtons.OK, HintDialog.Show("Text", "Hinweis", "Alt"))
        Assert.Equal(DialogButtons.OK, HintDialog.Show("Text", "Hinweis", "Frueh /ivl:30"))
        Assert.ThrowsAny(Of Exception)(Function() HintDialog.Show("Text", "Hinweis", "Alt /ivl:30"))
    End Sub

    <Fact>
    Public Sub GetProperty_KnowsOnlyTheDpiValue()
        Assert.Equal([Async].DpiValue, InputDialog.GetProperty("DpiValue"))
        Assert.Equal(0, InputDialog.GetProperty("width"))
    End Sub

End Class
