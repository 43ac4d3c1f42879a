Imports System.IO
Imports galvolin.common.ramain
Imports Selvolio.RaComfoBox.DataProvider.Model
Imports Selvolio.RaComfoBox.View.Windows.ViewModel

''' <summary>
''' Commands of 047_SelvolioRaComfoBoxView: the ComfoBox controls and their editor window (WPF, built and joined up;
''' WPF does not run under Mono). The command runs the editor window's view model, as RaComfoBox.ShowEditorWindow
''' hands it the list and its service, up to the save that the window's OK runs.
''' </summary>
Public Module Cmd047

    <Command("comfo-edit", "<id|name> [row ...]  the editor's view model: mask rules (help, numbering), add rows (columns split by '|', an empty key is numbered), save")>
    Public Function Edit(args As String()) As Integer
        Need(args, 1, "comfo-edit <id|name> [row ...]")
        Dim id As Integer
        Dim service As IComfoBoxService
        Dim definition As RaComfoBoxDefinition
        If Integer.TryParse(args(0), id) Then
            service = RaComfoBoxDefinitionServiceFactory.Create(id)
            definition = service.GetDefinitionById(id)
        Else
            service = New RaComfoBoxDefinitionService()
            definition = service.GetDefinitionByName(args(0))
        End If
        If definition Is Nothing Then
            Console.WriteLine("No pick list " & args(0))
            Return 1
        End If
        Dim model As New RaComfoBoxEditorWindowViewModel(definition, service)
        Console.WriteLine(model.Title & ": " & definition.Name & " (" & definition.Id & "), help " & model.HelpKeyword & " " & model.Helpfile)
        Console.WriteLine("Add " & model.AllowAddNew & ", edit " & model.AllowEdit & ", delete " & model.AllowDelete & ", move " & model.AllowMove)
        Console.WriteLine("Default list: " & String.Join(" | ", model.DefaultValueContent.Rows.Cast(Of DataRow)().Select(Function(r) r("DisplayMemberPath"))) & " (selected " & model.DefaultValueIndex & ")")
        For Each line In args.Skip(1)
            ' A new grid row: the window's grid writes its cells into ComfoContent.
            Dim row = model.ComfoContent.NewRow()
            Dim cells = line.Split("|"c)
            For i = 0 To Math.Min(cells.Length, model.ComfoContent.Columns.Count) - 1
                row(i) = cells(i)
            Next
            model.ComfoContent.Rows.Add(row)
        Next
        Dim save = model.SaveMaskCommand
        If Not save.CanExecute(Nothing) Then
            Console.WriteLine("Nothing to save")
            Return 1
        End If
        save.Execute(Nothing)
        Console.WriteLine("Saved " & definition.SourceInfo & ":")
        For Each r In definition.Rows
            Console.WriteLine(String.Join(" | ", r))
        Next
        Return 0
    End Function
End Module
