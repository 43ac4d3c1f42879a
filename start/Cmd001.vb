Imports System.Globalization
Imports Selvolio.Kostenrisiko.VM.ViewModel
Imports Selvolio.Kostenrisiko.Wpf.Helpers

''' <summary>
''' Commands of 001_SelvolioKostenrisikoWpf (Selvolio.Kostenrisiko.Wpf): the cost-risk calculator's WPF application.
''' WPF does not run under Mono: App, MainWindow, QuotentabelleWindow and the user controls are built and joined up;
''' a command runs what the main window does below WPF, its view model with the application's helpers.
''' </summary>
Public Module Cmd001

    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    <Command("risk-window", "[tab 0-2] [streitwert]  the main window's view model as MainWindow makes it: its tabs, the selected sheet (first instance) and the quota table it hands to QuotentabelleWindow")>
    Public Function Window(args As String()) As Integer
        ' As MainWindow's field initialiser does.
        Dim vm As New MainViewModel(New ErrorHandler(), New SendToEakte())
        Console.WriteLine("Window: " & vm.LbMain)
        For i = 0 To vm.KostensatzVMs.Count - 1
            Console.WriteLine("Tab " & i & ": " & vm.KostensatzVMs(i).LbName)
        Next
        ' The tab change sets the selected sheet (MainWindow.TrySetSelectedKostensatz).
        vm.SelectedKostensatzVM = vm.KostensatzVMs(If(args.Length > 0, Integer.Parse(args(0)), 0))
        Dim k = vm.SelectedKostensatzVM
        k.BasisVM.Basis.MitErsterInstanz = True
        k.BasisVM.Basis.Streitwert = If(args.Length > 1, Decimal.Parse(args(1), Inv), 10000D)
        Console.WriteLine("Selected: " & k.LbName & ", " & k.BasisVM.LbStreitwert & " " & k.BasisVM.Basis.Streitwert.ToString("0.00", Inv) &
                          ", " & k.ErsteInstanzVM.LbSummeInstanz & " " & k.Kostensatz.ErsteInstanz.Summe.ToString("0.00", Inv) &
                          ", Gesamtsumme " & k.Kostensatz.Gesamtsumme.ToString("0.00", Inv))
        ' Alt+Q: QuotentabelleWindow(SelectedKostensatzVM.QuotentabelleVM).
        Dim q = k.QuotentabelleVM
        Console.WriteLine(q.LbQuote & " | " & q.LbErsteInstanzKlaeger & " | " & q.LbErsteInstanzGegner)
        For Each e In q.KostensatzDaten.Quotentabelle.Eintraege
            Console.WriteLine(e.Quote.ToString("0.00", Inv) & If(e.IsBreakEvenQuote, "*", "") & " | " & e.ErsteInstanzKlaeger.ToString("0.00", Inv) & " | " & e.ErsteInstanzGegner.ToString("0.00", Inv))
        Next
        Return 0
    End Function
End Module
