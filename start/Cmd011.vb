' Calls the WDM text-variable classes from the console: program mode and licence, the variable
' list, placeholder replacement, log writing, date formats, the recipient block, and three
' dialogs. Variable commands first fill the store with GetDaten(0), then read Daten. The dialog
' commands share CloseAfter011, which reads a trailing number as a close delay and starts a timer
' before the dialog is shown.
Imports galvolin.bu.wdm
Imports galvolin.stm

''' <summary>Commands of 011_galvolinbuwdm: the WDM store of a program mode (runs up to its Jet/OLE DB call), the variable
''' list, placeholder replacement, the date formats of the placeholders, the recipient block of a letter, and the dialogs
''' (variable picker and search, mask name; a last number argument closes them after that many ms).</summary>
Public Module Cmd011

    ''' <summary>Closes the dialog after the number of ms that a last number argument gives (beyond the first required ones).</summary>
    Private Sub CloseAfter011(frm As Form, args As String(), required As Integer)
        ' The last argument counts as a delay only beyond the required ones: "a b 3000" with two
        ' required closes after 3 s, "a b" never.
        Dim ms = If(args.Length > required AndAlso IsNumeric(args.Last()), CInt(args.Last()), 0)
        ' Zero or no number: no timer, and the dialog waits for the user.
        If ms <= 0 Then Return
        Dim timer As New Timer With {.Interval = ms}
        AddHandler timer.Tick, Sub()
                                   ' Disposed first so Close runs only once.
                                   timer.Dispose()
                                   frm.Close()
                               End Sub
        timer.Start()
    End Sub

    <Command("wdm-open", "[wdm|azubi|vollzug|euro]  WDMClass: licence, Status (WDM.LOG), then the mode's store (Jet: runs up to OLE DB)")>
    Public Function Open011(args As String()) As Integer
        Dim wdm As New WDMClass()
        ' Status is called twice, once for the value and once for the comparison.
        Console.WriteLine("Status = " & wdm.Status() & " (ready: " & (wdm.Status() = WDMClass.eWDMSTATUS.WDMSTAT_READY) & ")")
        Dim mode = WDMClass.WDMPROGMODES.MODE_WDM
        ' "azubi" becomes MODE_azubi and is parsed case-insensitively; an unknown name throws
        ' here, outside the Try.
        If args.Length > 0 Then mode = CType([Enum].Parse(GetType(WDMClass.WDMPROGMODES), "MODE_" & args(0), True), WDMClass.WDMPROGMODES)
        Try
            ' Setting the mode can throw; one level of inner exception is printed, and the exit
            ' code is 1.
            wdm.WDMProgMode = mode
        Catch ex As Exception
            Console.WriteLine("WDMProgMode = " & mode.ToString() & ": " & ex.GetType().Name & ": " & ex.Message &
                              If(ex.InnerException Is Nothing, "", " <- " & ex.InnerException.GetType().Name & ": " & ex.InnerException.Message))
            Return 1
        End Try
        ' A mode of 0 is reported as not licensed.
        Console.WriteLine("WDMProgMode = " & wdm.WDMProgMode.ToString() & ", Kennzeichen '" & wdm.ProgMode2Kennzeichen & "' (licensed: " & (wdm.WDMProgMode <> 0) & ")")
        Return 0
    End Function

    <Command("wdm-vars", "[part-of-name]  the text variables every file offers (WDMClass.GetDaten without a pool): count, then name, type, description = value")>
    Public Function Vars011(args As String()) As Integer
        Dim wdm As New WDMClass()
        ' Fills Daten; the count and listing below depend on it.
        wdm.GetDaten(0)
        Console.WriteLine(wdm.Daten.Count & " variables")
        ' With no argument every variable is listed; otherwise name matching is case-insensitive.
        For Each v In wdm.Daten.Values.Where(Function(x) args.Length = 0 OrElse x.Name.IndexOf(args(0), StringComparison.OrdinalIgnoreCase) >= 0)
            Console.WriteLine(v.Name & " (" & v.VarTyp.ToString() & "): " & v.Beschreibung & If(String.IsNullOrEmpty(v.Value), "", " = " & v.Value))
        Next
        Return 0
    End Function

    <Command("wdm-replace", "<file-number|Start> <text> [mask]  replaces the text variables of a letter (XPlatzhalter.ReplaceWDM); Start (the start licence) marks the unknown ones")>
    Public Function Replace011(args As String()) As Integer
        Need(args, 2, "wdm-replace <file-number|Start> <text> [mask]")
        Using ph As New XPlatzhalter()
            ' A missing mask is passed as an empty string.
            Console.WriteLine(ph.ReplaceWDM(args(0), args(1), If(args.Length > 2, args(2), "")))
        End Using
        Return 0
    End Function

    <Command("wdm-log", "<info|warning|error> <message>  writes a line to the WDM log (TraceLogger, log4net) and prints the log's last line")>
    Public Function Log011(args As String()) As Integer
        Need(args, 2, "wdm-log <info|warning|error> <message>")
        ' Any level other than error or warning is logged as info.
        Select Case args(0).ToLowerInvariant()
            Case "error" : TraceLogger.LogError(args(1))
            Case "warning" : TraceLogger.LogWarning(args(1))
            Case Else : TraceLogger.LogInfo(args(1))
        End Select
        Console.WriteLine(TraceLogger.OutputFilename)
        ' Reads the whole log back and prints only its last line; Last throws on an empty file.
        Console.WriteLine(IO.File.ReadAllLines(TraceLogger.OutputFilename).Last())
        Return 0
    End Function

    <Command("wdm-date", "<yyyy-MM-dd>  a date as the letter placeholders write it (RADatumsformat)")>
    Public Function Date011(args As String()) As Integer
        Need(args, 1, "wdm-date <yyyy-MM-dd>")
        ' Strict ISO input independent of culture.
        Dim d = Date.ParseExact(args(0), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        ' Switches the thread to German culture, so Format below writes German month and day
        ' names.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Console.WriteLine("DatumsFormat = " & RADatumsformat.DatumsFormat & ", placeholder = " & RADatumsformat.PlatzhalterDollar6)
        Console.WriteLine("GibRADatum = " & RADatumsformat.GibRADatum(d))
        ' One line per parameter kind, with its format and the date rendered in it.
        For Each kind As RADatumsformat.ENUM_PARAMETER In [Enum].GetValues(GetType(RADatumsformat.ENUM_PARAMETER))
            Dim fmt = RADatumsformat.GibPlatzhalterDatumsFormat(kind)
            Console.WriteLine(kind.ToString() & " = " & fmt & " -> " & Format(d, fmt))
        Next
        Return 0
    End Function

    <Command("wdm-din", "<first-name> <name> <street> <postcode> <town> [country-code]  recipient block of a letter (xBriefdateiPH.WerteAus)")>
    Public Function Din011(args As String()) As Integer
        Need(args, 5, "wdm-din <first-name> <name> <street> <postcode> <town> [country-code]")
        Dim adr As New Adresse With {.Vor = args(0), .Nam = args(1), .Stra = args(2), .PLZ = args(3), .OrtNam = args(4)}
        ' The country code is set only when given.
        If args.Length > 5 Then adr.Alkz = args(5)
        Dim ph As New xBriefdateiPH With {.bdoAdresse = adr}
        Dim data = ph.WerteAus()
        ' Line breaks become " | " so the block prints on one line.
        Console.WriteLine(data.sDINPlatzhalter.Replace(vbCrLf, " | "))
        Console.WriteLine("$4 = " & data.sDollar4 & ", $4a = " & data.sDollar4a & ", $4b = " & data.sDollar4b)
        Return 0
    End Function

    <Command("wdm-picker", "[variable] [close-ms]  the variable picker (ui.WDMVariables: user, file and office tabs) with a variable selected; prints the variables inserted")>
    Public Function Picker011(args As String()) As Integer
        Using frm As New Form With {.Text = "WDM-Textvariablen", .Width = 420, .Height = 560}
            Dim picker As New galvolin.bu.wdm.ui.WDMVariables With {.Dock = DockStyle.Fill}
            frm.Controls.Add(picker)
            AddHandler picker.OnInsertVar, Sub(sender, e) Console.WriteLine("insert " & e.VarName & " (" & e.VarType.ToString() & "): " & e.VarBeschreibung)
            ' Initialize runs once the form is shown; a numeric first argument is a close delay,
            ' not a variable name.
            AddHandler frm.Shown, Sub()
                                      Console.WriteLine("Initialize = " & picker.Initialize())
                                      If args.Length > 0 AndAlso Not IsNumeric(args(0)) Then picker.SelectedVar(args(0))
                                  End Sub
            CloseAfter011(frm, args, 0)
            frm.ShowDialog()
        End Using
        Return 0
    End Function

    <Command("wdm-search", "[close-ms]  the variable search dialog over the variable list (ui.frmVarSearch.DoVarSearch); prints the variables inserted")>
    Public Function Search011(args As String()) As Integer
        Dim wdm As New WDMClass()
        ' The search dialog gets a store already filled by GetDaten(0).
        wdm.GetDaten(0)
        Using frm As New galvolin.bu.wdm.ui.frmVarSearch()
            AddHandler frm.OnInsertVar, Sub(sender, e) Console.WriteLine("insert " & e.VarName & ": " & e.Bezeichnung)
            CloseAfter011(frm, args, 0)
            frm.DoVarSearch(wdm, New galvolin.ui.RAPrinter(), Nothing)
            ' Printed only after DoVarSearch has returned.
            Console.WriteLine("closed")
        End Using
        Return 0
    End Function

    <Command("wdm-maskname", "<name> <description> [pool] [close-ms]  the name dialog of a new mask (frmUIGetMSKName.GetMaskenName) -> OK or cancelled")>
    Public Function MaskName011(args As String()) As Integer
        Need(args, 2, "wdm-maskname <name> <description> [pool] [close-ms]")
        Using frm As New frmUIGetMSKName()
            ' Two required arguments, so name and description are never read as a delay.
            CloseAfter011(frm, args, 2)
            ' A numeric third argument is taken as the delay, and the pool stays Nothing.
            Dim pool = If(args.Length > 2 AndAlso Not IsNumeric(args(2)), args(2), Nothing)
            Console.WriteLine("GetMaskenName = " & frm.GetMaskenName(args(0), args(1), True, pool))
        End Using
        Return 0
    End Function
End Module
