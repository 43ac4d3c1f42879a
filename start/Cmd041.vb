' Builds a KostensatzViewModel over a new cost sheet, then shows it, exports it or prints it.
' NewViewModel picks the sheet class and the Rechtsform by law field and wraps the sheet's data in
' the view model. It then sets the stage switches, the settlement flag and the detail flag through
' the view model's Basis, with the Streitwert last. riskvm-show reads captions and amounts back
' per instance and side. riskvm-export hands the view model or its QuotentabelleVM to the RTF,
' HTML or plain-text exporter. riskvm-print sends either one to KostensatzPrinter, for the printer
' or for a PDF file.
Imports System.Globalization
Imports Selvolio.Kostenrisiko
Imports Selvolio.Kostenrisiko.VM.Export
Imports Selvolio.Kostenrisiko.VM.ViewModel

''' <summary>Commands of 041_SelvolioKostenrisikoVM: the cost sheet's view models (captions, linked switches) and its exports.</summary>
Public Module Cmd041

    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' Unlike the sheet commands, --einigung here is a plain switch with no amount.
    ''' </summary>
    Private Const Optionen As String = "[--instanzen 0,1,2,3] [--einigung] [--details]"

    <Command("riskvm-show", "<zivil|arbeit|familie> <streitwert> " & Optionen & "  the sheet's view models: captions and amounts per instance, linked switches")>
    Public Function Show(args As String()) As Integer
        Need(args, 2, "riskvm-show zivil 10000 --instanzen 1,2 --einigung --details")
        Dim vm = NewViewModel(args)
        Console.WriteLine(vm.LbName & ": " & vm.BasisVM.LbStreitwert & " " & vm.BasisVM.Basis.Streitwert.ToString("0.00", Inv))
        For Each inst In {vm.ErsteInstanzVM, vm.ZweiteInstanzVM, vm.DritteInstanzVM}
            ' Inactive instances are still listed and are marked ", off".
            Console.WriteLine(inst.LbInstanzHeader & " (" & inst.Labels.ToString() & If(inst.Instanz.Aktiv, "", ", off") & "): " & inst.LbSummeInstanz & " " & inst.Instanz.Summe.ToString("0.00", Inv))
            ' --details sets ShowDetails only on the first instance's Vertretung. The flags
            ' printed for the other sides show whether the view models pass that setting on.
            For Each seite In {Tuple.Create(inst.LbVertretungHeader, inst.VertretungVM), Tuple.Create(inst.LbGegnerHeader, inst.GegnerVM)}
                Dim a = seite.Item2
                Console.WriteLine("  " & seite.Item1 & " [" & a.Labels.ToString() & ", ShowEinigung " & a.ShowEinigung & ", ShowDetails " & a.ShowDetails & "]: " &
                                  a.LbVerfahrensgebuehr & " = " & a.Anwaltskosten.Verfahrensgebuehr.ToString("0.00", Inv) & "; " &
                                  a.LbTerminsgebuehr & " = " & a.Anwaltskosten.Terminsgebuehr.ToString("0.00", Inv) & "; " &
                                  a.LbSumme & " = " & a.Anwaltskosten.Summe.ToString("0.00", Inv))
            Next
        Next
        Return 0
    End Function

    <Command("riskvm-export", "<rtf|html|text|quoten-rtf|quoten-html> <zivil|arbeit|familie> <streitwert> " & Optionen & "  export the sheet (or its quota table) as the view models' exporters write it")>
    Public Function Export(args As String()) As Integer
        Need(args, 3, "riskvm-export rtf zivil 10000 --instanzen 0,1")
        ' The output format is taken off, so NewViewModel again finds the law field at index 0 and
        ' the Streitwert at index 1.
        Dim vm = NewViewModel(args.Skip(1).ToArray())
        Select Case args(0)
            Case "rtf" : Console.WriteLine(New RtfExport().ExportToRtf(vm))
            Case "html" : Console.WriteLine(HtmlExporter.ExportToHtml(10, vm))
            Case "text" : Console.WriteLine(PlainTextExporter.ExportToPlainText(vm))
            Case "quoten-rtf" : Console.WriteLine(New RtfExport().ExportToRtf(vm.QuotentabelleVM))
            Case "quoten-html" : Console.WriteLine(HtmlExporter.ExportToHtml(10, vm.QuotentabelleVM))
            Case Else : Throw New ArgumentException("rtf, html, text, quoten-rtf or quoten-html: " & args(0))
        End Select
        Return 0
    End Function

    <Command("riskvm-print", "<kostensatz|quoten> <zivil|arbeit|familie> <streitwert> [--quer] [--pdf <file>] " & Optionen & "  print the sheet (or its quota table) on the default printer through KostensatzPrinter, or as PDF")>
    Public Function Print(args As String()) As Integer
        Need(args, 3, "riskvm-print kostensatz zivil 10000 --instanzen 1,2")
        Dim vm = NewViewModel(args.Skip(1).ToArray())
        Dim quer = args.Contains("--quer")
        Dim n = Array.IndexOf(args, "--pdf")
        ' n > 0 ignores position 0, which always holds the output kind.
        Dim pdf = If(n > 0, args(n + 1), Nothing)
        Select Case args(0)
            ' The landscape flag (quer) goes only to the sheet calls; the quota-table calls take
            ' none.
            Case "kostensatz" : If pdf Is Nothing Then KostensatzPrinter.PrintKostensatz(vm, quer) Else KostensatzPrinter.CreateKostensatzPdf(pdf, vm, quer)
            Case "quoten" : If pdf Is Nothing Then KostensatzPrinter.PrintQuotentabelle(vm.QuotentabelleVM) Else KostensatzPrinter.CreateQuotentabellePdf(pdf, vm.QuotentabelleVM)
            Case Else : Throw New ArgumentException("kostensatz or quoten: " & args(0))
        End Select
        ' If(pdf, …) prints the PDF path when one was given. Otherwise it prints the printer name
        ' from a new PrinterSettings, which names the default printer.
        Console.WriteLine(If(pdf, "Printed on " & New Drawing.Printing.PrinterSettings().PrinterName))
        Return 0
    End Function

    ''' <summary>The view model of a new sheet of the chosen law field; the inputs are then set as a user enters them in the window.</summary>
    Private Function NewViewModel(args As String()) As KostensatzViewModel
        Dim k As Kostensatz
        Dim form As Data.Rechtsform
        Select Case args(0).ToLowerInvariant()
            Case "zivil" : k = New ZivilrechtKostensatz() : form = Data.Rechtsform.Zivilrecht
            Case "arbeit" : k = New ArbeitsrechtKostensatz() : form = Data.Rechtsform.Arbeitsrecht
            Case "familie" : k = New FamilienrechtKostensatz() : form = Data.Rechtsform.Familienrecht
            Case Else : Throw New ArgumentException("zivil, arbeit or familie: " & args(0))
        End Select
        Dim vm As New KostensatzViewModel(k.KostensatzDaten, form, Nothing)
        Dim b = vm.BasisVM.Basis
        Dim n = Array.IndexOf(args, "--instanzen")
        If n > 0 Then
            Dim stufen = args(n + 1).Split(","c)
            b.MitAussergerichtlichenKosten = stufen.Contains("0")
            b.MitErsterInstanz = stufen.Contains("1")
            b.MitZweiterInstanz = stufen.Contains("2")
            b.MitDritterInstanz = stufen.Contains("3")
        End If
        ' MitEinigung is always assigned, so leaving out the flag turns it off rather than keeping
        ' the sheet's default.
        b.MitEinigung = args.Contains("--einigung")
        If args.Contains("--details") Then vm.ErsteInstanzVM.VertretungVM.ShowDetails = True
        ' The Streitwert is set after the switches, as in the window.
        b.Streitwert = Decimal.Parse(args(1), Inv)
        Return vm
    End Function
End Module
