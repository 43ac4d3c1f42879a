' Two console commands cover the PDF viewer part without showing any window. pdfview checks the
' job name against ViewerJobs and sets up the suite on the data folder beside the executable. It
' then runs ModuleInitializer.Initialize, prints PdfViewerCreationOptions.Instance together with
' RADat(283), reports the optional file and prints the job's description. pdfview-notedate turns a
' local time into a PDF date with Utils.GetUtcDate and back with Utils.GetLocalDate, the way a
' note shows its date.
Imports System.IO
Imports pdftron.PDF.Tools.Utilities
Imports Selvolio.Shared
Imports Selvolio.Shared.View.Controller

''' <summary>
''' Commands of 055_Selvolio: the WPF viewer controls (PreviewControl, PdfViewUserControl, AnnotationPopup,
''' ToolManager and its stamp tools). WPF does not run under Mono: a command runs the part's code that does
''' not need it (the viewer's start-up: assembly resolver, rendering options from the runtime; the note dates)
''' and names the window that takes the job over.
''' </summary>
Public Module Cmd055

    ''' <summary>
    ''' The keys are the only first arguments pdfview accepts, compared case-sensitively by the
    ''' default comparer; each value describes what the viewer window does for that job.
    ''' </summary>
    Private ReadOnly ViewerJobs As New Dictionary(Of String, String) From {
        {"show", "PreviewControl.CurrentDocument = file (PDF, TIFF/images, URL); SetDoc, templates for empty/invalid/password"},
        {"page", "GoToNextPage/PreviousPage/FirstPage/LastPage, GoToPage, ZoomIn/ZoomOut, Rotate*, PageViewMode, Bookmarks, swipe to the next/previous document"},
        {"password", "RequestPassword (PasswordEventArgs), RemovePasswordSecurity -> decrypted file saved, PasswordRemovedAndFileSaved"},
        {"stamp", "ToolManager.CreateStandardReceiptStamp/DeadlineStamp/ResubmissionStamp, Move*/Save* (positions in <DatPath>\Benutzer\Stamp.ini)"},
        {"save", "ToolManager.SaveCurrentDocument -> <file>.xfdf sidecar; PdfViewUserControl.Save"},
        {"note", "AnnotationPopup of a markup annotation: text edited, minimised or closed"}}

    <Command("pdfview", "<show|page|password|stamp|save|note> [file]  the viewer's start-up (assembly resolver, rendering options); the window needs WPF")>
    Public Function View(args As String()) As Integer
        Need(args, 1, "pdfview <show|page|password|stamp|save|note> [file]")
        ' The exception reaches Main as a TargetInvocationException, which prints it and returns
        ' 1.
        If Not ViewerJobs.ContainsKey(args(0)) Then Throw New ArgumentException("unknown job: " & args(0))
        ' If the suite cannot be set up, the command returns 1 before any viewer code runs.
        If Not SetupSuite(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")) Then Return 1
        ' The viewer's start-up runs before its creation options are read below.
        ModuleInitializer.Initialize()
        With PdfViewerCreationOptions.Instance
            Console.WriteLine("PdfViewerCreationOptions: software rendering " & .UseSoftwareRendering & " (RADat(283) " & galvolin.common.ramain.RARuntime.Instance.RADat(283) & "), caching " & .IsCachingEnabled & ", anti-aliasing " & .IsAntiAliasingEnabled & ", progressive " & .IsProgressiveRenderingEnabled)
        End With
        ' The file is optional, and a missing file is only reported, so the command still returns
        ' 0.
        If args.Length > 1 Then Console.WriteLine("File: " & args(1) & If(File.Exists(args(1)), " (" & New FileInfo(args(1)).Length & " bytes)", " (not found)"))
        Console.WriteLine(args(0) & ": " & ViewerJobs(args(0)))
        Console.WriteLine("The window needs WPF (host: 031 DialogWindow, pdf:PreviewControl RaPdfViewer); WPF does not run under Mono, so it is not shown.")
        Return 0
    End Function

    <Command("pdfview-notedate", "<yyyy-MM-dd HH:mm:ss> [UT-hours]  an annotation's PDF date as AnnotationPopup shows it (Utils.GetLocalDate)")>
    Public Function NoteDate(args As String()) As Integer
        Need(args, 1, "pdfview-notedate <yyyy-MM-dd HH:mm:ss> [UT-hours]")
        ' ParseExact with the invariant culture accepts only the exact pattern; other text throws
        ' FormatException, which Main prints as an error.
        Dim pdfDate = Utils.GetUtcDate(DateTime.ParseExact(args(0), "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture))
        ' Only the hour offset is replaced. CByte throws for negative values, values above 255 or
        ' non-numeric text.
        If args.Length > 1 Then pdfDate.UT_hour = CByte(args(1))
        ' The local time zone's id is printed so the converted time can be checked against it.
        Console.WriteLine("PDF date " & args(0) & " UT+" & pdfDate.UT_hour & " -> " & Utils.GetLocalDate(pdfDate).ToString("dd.MM.yyyy HH:mm") & " (" & TimeZoneInfo.Local.Id & ")")
        Return 0
    End Function
End Module
