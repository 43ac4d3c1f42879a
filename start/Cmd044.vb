' Reads and writes the settings objects that the Office and Outlook dialogs use. office-settings
' can first store a find-mail method, globally or locally, then reads it back; outlook-settings
' only reads.
Imports Selvolio.Office
Imports Selvolio.Office.Controls

''' <summary>Commands of 044_SelvolioOfficeControls (office dialogs): the settings the Office and Outlook dialogs read and write.</summary>
Public Module Cmd044

    <Command("office-settings", "[global|local <methode>]  Outlook hand-over settings: mail-finding method (GLOBAL.INI before the user's RAWORD.INI, default 2), parameters 283/644; writes the method first if given (OfficeSettings)")>
    Public Function OfficeSettingsCmd(args As String()) As Integer
        Dim s As New OfficeSettings()
        ' Writes only when both arguments are given. Any first argument other than "global" writes
        ' locally.
        If args.Length >= 2 Then
            s.FindMailMethod = CInt(args(1))
            If args(0) = "global" Then s.WriteGlobal() Else s.WriteLocal()
            ' Reads again after writing, so the printed values come from storage and not from the
            ' field just set.
            s.Read()
        End If
        ' The two parameter texts are trimmed before printing.
        Console.WriteLine("FindMailMethod: " & s.FindMailMethod & "  global: " & s.IsFindMailMethodGlobal & "  P283: " & s.Parameter_283.Trim() & "  P644: " & s.Parameter_644.Trim())
        Return 0
    End Function

    <Command("outlook-settings", "  word/e-mail options of the user's RAWORD.INI as the Outlook dialogs read them (OutlookSettings)")>
    Public Function OutlookSettingsCmd(args As String()) As Integer
        Dim s As New OutlookSettings()
        Console.WriteLine("Format: " & s.SaveFileType.ToString() & "  Stoppstellen: " & s.UseStopMode & "  Sternlogik: " & s.UseStarLogic & "  Textbausteine: " & s.TextInsertMode.ToString() &
                          "  Briefanrede: " & s.UseSalutation & "  Briefkopf: " & s.LetterHead & "  Briefköpfe: " & s.BkList.Count)
        Return 0
    End Function

End Module
