Imports Selvolio.EAkte.Shared.Views.Model

''' <summary>
''' Commands of 038_SelvolioEAkteSharedViews (Selvolio.EAkte.Shared.Views): the e-file's save form. WPF does not run
''' under Mono: DocumentSaveDialogControl, its folder and direction combo boxes are built with their default styles
''' (Themes/Generic.xaml) and joined to the host dialogs of 028/044; a command runs the part's code that needs no WPF.
''' </summary>
Public Module Cmd038

    <Command("eakte-postkorb", "[ohne-aktensb]  the e-inbox targets of the save form (fixed entries, then the users with a path)")>
    Public Function Postkorb(args As String()) As Integer
        Dim list = clsPostkorbBenutzer.GetPostkorbBenutzer(args.Length = 0)
        If list Is Nothing Then
            Console.WriteLine("no list (the user list could not be read)")
            Return 1
        End If
        For Each b As EpkBenutzer In list
            Console.WriteLine(b.ID & " | " & b.Text.Replace(vbTab, " ") & " | " & b.Name)
        Next
        Return 0
    End Function
End Module
