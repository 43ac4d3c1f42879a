' Wraps print-file numbering (DruckdateiNummer) and the word-processor start. Both print-file
' commands first apply "number=value" arguments to runtime parameters through SetParameters. In
' Finally, they write the earlier values back, so the overrides last for one run only, even when
' the call throws. office-ddnr asks for the next print file name. office-ddbody draws the next
' number from a pool folder and lists any de-sync copies. office-tv starts a word processor and
' prints its ready event and result.
Imports System.IO
Imports galvolin.common.ramain
Imports Selvolio.Office
Imports Selvolio.Office.Druckdateien

''' <summary>Commands of 045_SelvolioOffice: print file numbers (Druckdateien) and the word processor's start.</summary>
Public Module Cmd045

    ''' <summary>
    ''' Writes the parameters given as number=value (e.g. 280=J, 283=rmm, 642=A) for one job and
    ''' returns the values they had, for RestoreParameters.
    ''' </summary>
    Private Function SetParameters(args As IEnumerable(Of String)) As Dictionary(Of Integer, String)
        Dim before As New Dictionary(Of Integer, String)
        ' Arguments without "=", such as the document type, folder or year, are skipped.
        For Each a In args.Where(Function(x) x.Contains("="))
            ' The number is the text before the first "="; the value is everything after it, so
            ' "283=a=b" writes "a=b".
            Dim n = CInt(a.Substring(0, a.IndexOf("="c)))
            ' Only the first old value is kept, so "280=J 280=N" restores the value from before
            ' the run and not J.
            If Not before.ContainsKey(n) Then before(n) = RARuntime.Instance.RADatDollar(n)
            RARuntime.Instance.RAWriteDatDollar(n, a.Substring(a.IndexOf("="c) + 1))
        Next
        Return before
    End Function

    Private Sub RestoreParameters(before As Dictionary(Of Integer, String))
        For Each p In before
            RARuntime.Instance.RAWriteDatDollar(p.Key, p.Value)
        Next
    End Sub

    <Command("office-ddnr", "[rtf|doc|docx|odt|alle] [number=value...]  next print file name in the pool (parameters such as 108=100, 280=J, 642=A set for this run)")>
    Public Function NextDD(args As String()) As Integer
        Dim before = SetParameters(args)
        Try
            Dim dd As New DruckdateiNummer()
            If args.Length > 0 AndAlso Not args(0).Contains("=") Then
                ' The first argument counts as a document type only when it holds no "=". "docx"
                ' becomes the member "eDT_docx", matched ignoring case.
                dd.DDNummer_DocType = [Enum].Parse(GetType(DruckdateiNummer.eDDNummerType), "eDT_" & args(0), True)
            End If
            Dim sFilename As String = Nothing, sShort As String = Nothing, sBody As String = Nothing
            Dim lDDNr, lBenutzer As Integer
            ' All five results come back through ByRef arguments.
            dd.DDNummer_GetNextDD(sFilename, sShort, lDDNr, lBenutzer, sBody)
            Console.WriteLine("File:   " & sFilename)
            Console.WriteLine("Short:  " & sShort)
            Console.WriteLine("Number: " & lDDNr & ", user " & lBenutzer & ", body " & sBody)
        Finally
            RestoreParameters(before)
        End Try
        Return 0
    End Function

    <Command("office-ddbody", "<pool-folder> [year] [number=value...]  draw the next number from the folder's <yy>.dat (283=rmm: mobile box with its local cache and de-sync copy)")>
    Public Function DDBody(args As String()) As Integer
        Need(args, 1, "office-ddbody <pool-folder> [year] [number=value...]")
        Dim before = SetParameters(args)
        Try
            Dim folder = args(0)
            ' A relative folder is placed under the pool path; RAAddBackSlash supplies the
            ' separator, so "dd" becomes the pool path plus "dd".
            If Not Path.IsPathRooted(folder) Then folder = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & folder
            ' Makes sure the folder exists before the number is drawn; an existing folder is left
            ' as it is.
            Directory.CreateDirectory(folder)
            ' The second argument is the year only when it holds no "="; otherwise an empty year
            ' is passed.
            Dim sYear = If(args.Length > 1 AndAlso Not args(1).Contains("="), args(1), "")
            Dim sDDnr As String = Nothing
            Dim sBody = New DruckdateiNummer().DDNummer_GetDDBody(folder, sYear, sDDnr)
            Console.WriteLine("Body:   " & sBody)
            Console.WriteLine("Number: " & sDDnr & ", year " & sYear)
            Dim sync = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "de-sync")
            If Directory.Exists(sync) Then
                For Each f In Directory.GetFiles(sync, "*.dat", SearchOption.AllDirectories)
                    ' Each file is shown relative to the de-sync folder, with its contents.
                    Console.WriteLine("de-sync: " & f.Substring(sync.Length + 1) & " = " & File.ReadAllText(f))
                Next
            End If
        Finally
            RestoreParameters(before)
        End Try
        Return 0
    End Function

    <Command("office-tv", "[bevorzugt|winword|kanzleitextverarbeitung|keine] [window-style 0-6]  start the word processor through StartTextverarbeitungSimple")>
    Public Function StartTV(args As String()) As Integer
        Dim tv = StartTextverarbeitungSimple.Textverarbeitung.raTV_bevorzugt
        ' The name gets the prefix raTV_ and is matched ignoring case. Without an argument, the
        ' preferred word processor is used.
        If args.Length > 0 Then tv = [Enum].Parse(GetType(StartTextverarbeitungSimple.Textverarbeitung), "raTV_" & args(0), True)
        Dim style = If(args.Length > 1, CType(CInt(args(1)), StartTextverarbeitungSimple.WindowStyle), StartTextverarbeitungSimple.WindowStyle.NormalFocus)
        Dim starter As New StartTextverarbeitungSimple()
        ' The handler is attached before the start, so an event raised during
        ' StarteEineTextverarbeitung is printed too.
        AddHandler starter.TextverarbeitungBereitOderTimeOut, Sub(sender, bTimeOut) Console.WriteLine("Event:  ready, time-out " & bTimeOut)
        Try
            Console.WriteLine("Started: " & starter.StarteEineTextverarbeitung(tv, style))
        Catch ex As Exception
            Console.WriteLine("Error:  " & ex.Message & If(ex.InnerException Is Nothing, "", ": " & ex.InnerException.Message))
        End Try
        ' Printed even after an exception, so the starter's state after a failure is visible.
        Console.WriteLine("Result: " & starter.wdReturn.ToString() & ", Word version " & starter.WordVersion)
        Return 0
    End Function
End Module
