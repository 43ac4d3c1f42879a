Imports Selvolio.MasterData.View.Helpers

''' <summary>Commands of 043_SelvolioMasterDataView: the number box's format correction (the WPF controls themselves need Windows).</summary>
Public Module Cmd043

    <Command("mdv-correct", "<case file number>  the case-file number box's auto-correction (CaseFileNrCorrector): 12345 -> 123/45, 123-4 -> 123/4, sub-file 0n dropped")>
    Public Function Correct(args As String()) As Integer
        Need(args, 1, "mdv-correct <case file number>")
        Dim result = New CaseFileNrCorrector().Correct(args(0))
        Console.WriteLine(result.FixedCaseFileNr & If(result.NeededFixing, "  (corrected)", "  (unchanged)"))
        Return 0
    End Function
End Module
