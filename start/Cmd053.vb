Imports galvolin.common.ramain
Imports Selvolio.Shared.View.ControlPresentation

''' <summary>
''' Commands of 053/054_SelvolioSharedView (Selvolio.Shared.View): the WPF control kit. WPF does not run under Mono:
''' the windows, dialogs and controls are built and joined up (RaWindow, Themes/Generic.xaml); a command runs the
''' part's code that does not need WPF, the menu-bar presentation that the controls read from the runtime's parameters.
''' </summary>
Public Module Cmd053

    <Command("view-presentation", "[Icon|Text|IconAndText] [text]  ControlPresentationEx: the mode from the runtime (RADat 283 ""#11791"", 250, 249 ""I"") and what an item shows")>
    Public Function Presentation(args As String()) As Integer
        Dim item As New ControlPresentationEx()
        Console.WriteLine("Mode from the runtime: " & item.ControlPresentationMode.ToString() & " (RADat 283 """ & RARuntime.Instance.RADat(283) & """, 250 """ & RARuntime.Instance.RADat(250) & """, 249 """ & RARuntime.Instance.RADat(249) & """)")
        Dim mode = If(args.Length > 0, CType([Enum].Parse(GetType(ControlPresentationMode), args(0)), ControlPresentationMode), item.ControlPresentationMode)
        Dim text = If(args.Length > 1, args(1), "")
        ' What the item's change callbacks run (Mono's WindowsBase does not call them).
        item.Update(mode, text)
        Console.WriteLine("Mode " & mode.ToString() & ", text """ & text & """: icon " & item.IsImageVisible & ", text " & item.IsTextVisible & ", spacer " & item.IsSpacerVisible)
        Return 0
    End Function
End Module
