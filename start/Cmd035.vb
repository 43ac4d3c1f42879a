' Console commands that exercise the settings library. They cover typed settings with their change
' and reject events and state snapshots, one-of and many-of selections, INI-backed loading and
' saving, container trees, DAT parameters, mask tables and printer queries. Each command builds
' its objects from the argument array, attaches handlers that write to the console, drives the
' objects, and prints values through the shared ShowSetting helper. Only set-param and set-mask
' start the runtime, through SetupRuntime, and they return 1 when it does not start.
Imports System.IO
Imports Selvolio.Common.Settings
Imports Selvolio.Common.Settings.ContainerModel
Imports Selvolio.Common.Settings.IO

''' <summary>Commands of 035_SelvolioCommonSettings: typed settings, selections, INI keys, container trees, DAT parameters, masks, printers.</summary>
Public Module Cmd035

    <Command("set-check", "<int|decimal|string|path|bool|address|toggle> <value|null> [min] [max]  set a value on a new setting, print its events, then undo it by its state")>
    Public Function Check(args As String()) As Integer
        ' At least the kind and the value are required; the min and max bounds are read only when
        ' they are present.
        Need(args, 2, "set-check <int|decimal|string|path|bool|address|toggle> <value|null> [min] [max]")
        ' The literal word "null" becomes Nothing, so each setting's handling of a missing value
        ' can be tried from the command line.
        Dim v = If(args(1) = "null", Nothing, args(1))
        Dim setting As ISetting
        Select Case args(0)
            Case "int"
                Dim s As New IntSetting("Wert", 5)
                ' Bounds are set before any value is assigned, so the value assigned later is
                ' checked against them; Integer.Parse here uses the current culture.
                If args.Length > 2 Then s.MinValue = Integer.Parse(args(2))
                If args.Length > 3 Then s.MaxValue = Integer.Parse(args(3))
                setting = Watch(s)
            Case "decimal"
                Dim s As New DecimalSetting("Betrag", 1.5D) With {.DecimalPlaces = 2}
                ' Decimals are parsed with the invariant culture, so "1.5" reads as one and a half
                ' whatever the machine's locale.
                If args.Length > 2 Then s.MinValue = Decimal.Parse(args(2), Globalization.CultureInfo.InvariantCulture)
                If args.Length > 3 Then s.MaxValue = Decimal.Parse(args(3), Globalization.CultureInfo.InvariantCulture)
                setting = Watch(s)
            Case "string" : setting = Watch(New StringSetting("Text", "alt"))
            Case "path" : setting = Watch(New PathSetting("Pfad", "/tmp"))
            Case "bool" : setting = Watch(New BooleanSetting("Schalter", False))
            ' With fewer than four arguments the predicate accepts every address; otherwise
            ' args(2) and args(3) form an inclusive range, parsed again on each call. Example:
            ' "address 7 1 5" gives False for 7.
            Case "address" : setting = Watch(New AddressSetting("Adresse", 1, "", Function(i) args.Length < 4 OrElse (i >= Integer.Parse(args(2)) AndAlso i <= Integer.Parse(args(3)))))
            ' The toggle is not passed through Watch, so its ValueChanging events are not printed.
            Case "toggle" : setting = New Toggleable(Of Integer?)(New IntSetting("Innen", 5), "Umschalter", False)
            Case Else : Throw New ArgumentException("unknown kind: " & args(0))
        End Select
        ' ValueChanged is printed for every kind, including whether the event reports HasChanged.
        AddHandler setting.ValueChanged, Sub(s, e) Console.WriteLine("ValueChanged (HasChanged " & e.HasChanged & ")")
        Dim toggle = TryCast(setting, Toggleable(Of Integer?))
        If toggle Is Nothing Then AddHandler setting.ValueRejected, Sub(s, e) Console.WriteLine("ValueRejected: " & e.Message)
        Dim state = setting.GetState()
        If toggle IsNot Nothing Then
            AddHandler toggle.Value.ValueRejected, Sub(s, e) Console.WriteLine("ValueRejected: " & e.Message)
            ' The toggle is activated before its inner value is assigned.
            toggle.IsActive = True
            ' The CType to Integer? keeps Nothing as null; without it, If would type the result as
            ' Integer and Nothing would become 0.
            toggle.InnerValue = If(v Is Nothing, Nothing, CType(Integer.Parse(v), Integer?))
        Else
            Select Case args(0)
                ' CObj makes If yield Object, so Nothing reaches the setting as null instead of
                ' being turned into 0.
                Case "int", "address" : setting.Value = If(v Is Nothing, Nothing, CObj(Integer.Parse(v)))
                Case "decimal" : setting.Value = If(v Is Nothing, Nothing, CObj(Decimal.Parse(v, Globalization.CultureInfo.InvariantCulture)))
                ' Boolean.Parse throws on Nothing, so "null" cannot be given for the bool kind.
                Case "bool" : setting.Value = Boolean.Parse(v)
                ' The string and path kinds take the raw text, Nothing included.
                Case Else : setting.Value = v
            End Select
        End If
        Console.WriteLine("Value: " & ShowSetting(setting))
        setting.ApplyState(state)
        Console.WriteLine("After ApplyState: " & ShowSetting(setting))
        Try
            ' A fresh StringSetting's state is applied to this setting to show the refusal; only
            ' InvalidOperationException is caught, and any other exception ends the command.
            setting.ApplyState(New StringSetting().GetState())
        Catch ex As InvalidOperationException
            Console.WriteLine("State of another setting: " & ex.Message)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' The method is generic so it can reach the typed ValueChanging event and its NewValue. It
    ''' returns the same instance so the calls above can wrap a constructor.
    ''' </summary>
    Private Function Watch(Of T)(setting As ISetting(Of T)) As ISetting(Of T)
        AddHandler setting.ValueChanging, Sub(s, e) Console.WriteLine("ValueChanging to " & If(e.NewValue Is Nothing, "<null>", e.NewValue.ToString()))
        Return setting
    End Function

    ''' <summary>
    ''' For a toggle this recurses into the inner setting, prefixed with the active flag. A null
    ''' value shows as &lt;null&gt;, and string sequences such as a ManyOfMany value show in braces,
    ''' e.g. {a, c}. A plain String is IEnumerable(Of Char), not of String, so it falls through to
    ''' ToString.
    ''' </summary>
    Private Function ShowSetting(setting As ISetting) As String
        Dim toggle = TryCast(setting, IToggleableBase)
        If toggle IsNot Nothing Then Return "(Active " & toggle.IsActive & ") " & ShowSetting(CType(toggle.Value, ISetting))
        If setting.Value Is Nothing Then Return "<null>"
        Dim list = TryCast(setting.Value, IEnumerable(Of String))
        Return If(list IsNot Nothing, "{" & String.Join(", ", list) & "}", setting.Value.ToString())
    End Function

    <Command("set-pick", "<one|many> <items,...> <value[,value...]> [remove-item]  choose from a list, then remove an item")>
    Public Function Pick(args As String()) As Integer
        ' Kind, item list and value are required; the item to remove is optional.
        Need(args, 3, "set-pick <one|many> <items,...> <value[,value...]> [remove-item]")
        Dim items = args(1).Split(","c)
        Dim setting As ISetting
        Dim hasItems As IHasItems(Of String)
        ' Any first argument other than "one" builds a ManyOfMany.
        If args(0) = "one" Then
            Dim one As New OneOfMany(Of String)("Auswahl", items)
            ' The same object is held twice: as ISetting for its value and events, and as
            ' IHasItems for its item list.
            setting = one : hasItems = one
        Else
            Dim many As New ManyOfMany(Of String)("Auswahl", items)
            setting = many : hasItems = many
        End If
        AddHandler setting.ValueRejected, Sub(s, e) Console.WriteLine("ValueRejected: " & e.Message)
        AddHandler setting.ValueChanged, Sub(s, e) Console.WriteLine("ValueChanged (HasChanged " & e.HasChanged & ")")
        AddHandler hasItems.ItemsChanged, Sub(s, e) Console.WriteLine("ItemsChanged (HasChanged " & e.HasChanged & ")")
        ' "one" assigns a single string, while "many" assigns the comma-split array. Example:
        ' "many a,b,c a,c" assigns {a, c}.
        setting.Value = If(args(0) = "one", CObj(args(2)), args(2).Split(","c))
        Console.WriteLine("Value: " & ShowSetting(setting))
        If args.Length > 3 Then
            hasItems.Remove(args(3))
            Console.WriteLine("Removed: " & args(3))
        End If
        Console.WriteLine("Items: " & String.Join(", ", hasItems.Items))
        ' The value is printed again after the removal to show how the current selection responds.
        Console.WriteLine("Value: " & ShowSetting(setting))
        Return 0
    End Function

    <Command("set-ini", "<ini-file> <section> <key:int|decimal|bool|scope[=new-value]>...  load keys of an INI file into settings; write the new values back")>
    Public Function Ini(args As String()) As Integer
        ' The INI file, the section and at least one key spec are required.
        Need(args, 3, "set-ini <ini-file> <section> <key:int|decimal|bool|scope[=new-value]>...")
        Dim settings As New List(Of ISetting)
        Dim ios As New List(Of SettingIO)
        Dim changes As New List(Of Action)
        For Each spec In args.Skip(2)
            ' The split stops at three parts, so the new value keeps any further ':' or '='.
            ' Example: "Port:int=8080" gives Port, int and 8080.
            Dim parts = spec.Split(New Char() {":"c, "="c}, 3)
            Dim key = parts(0)
            Dim newValue = If(parts.Length > 2, parts(2), Nothing)
            ' Any type word other than int, decimal or bool is treated as a scope key.
            Select Case parts(1)
                Case "int"
                    Dim s As New IntSetting(key)
                    ios.Add(SettingIOUtils.BuildIntSettingIO(s, args(0), args(1), key, -1))
                    settings.Add(s)
                    ' Changes are stored as closures and run only after Load, so the loaded values
                    ' are printed first and then replaced. Each closure captures its own s,
                    ' declared inside the loop body.
                    If newValue IsNot Nothing Then changes.Add(Sub() s.Value = Integer.Parse(newValue))
                Case "decimal"
                    Dim s As New DecimalSetting(key)
                    ios.Add(SettingIOUtils.BuildDecimalSettingIO(s, args(0), args(1), key))
                    settings.Add(s)
                    ' Unlike set-check, this Decimal.Parse uses the current culture.
                    If newValue IsNot Nothing Then changes.Add(Sub() s.Value = Decimal.Parse(newValue))
                Case "bool"
                    Dim s As New BooleanSetting(key)
                    ios.Add(SettingIOUtils.BuildBooleanSettingIO(s, args(0), args(1), key))
                    settings.Add(s)
                    If newValue IsNot Nothing Then changes.Add(Sub() s.Value = Boolean.Parse(newValue))
                Case Else
                    ' Every SettingScope member is offered as a choice, and the dictionary pairs
                    ' each member with its name.
                    Dim values = [Enum].GetValues(GetType(SettingScope)).Cast(Of SettingScope)()
                    Dim s As New OneOfMany(Of SettingScope)(key, values)
                    ios.Add(SettingIOUtils.BuildEnumSettingIO(s, args(0), args(1), key, values.ToDictionary(Function(x) x, Function(x) x.ToString())))
                    settings.Add(s)
                    If newValue IsNot Nothing Then changes.Add(Sub() s.Value = CType([Enum].Parse(GetType(SettingScope), newValue), SettingScope))
            End Select
        Next
        ' One bulk IO runs Load and Save over every key spec in a single call each.
        Dim bulk = SettingIOUtils.BuildBulkSettingIO(ios.ToArray())
        Console.WriteLine("Load: " & bulk.Load())
        For Each s In settings
            Console.WriteLine("  " & s.Label & " = " & ShowSetting(s))
        Next
        ' The file is saved and printed only when at least one spec carried a new value.
        If changes.Count > 0 Then
            changes.ForEach(Sub(c) c())
            Console.WriteLine("Save: " & bulk.Save())
            Console.Write(File.ReadAllText(args(0)))
        End If
        Return 0
    End Function

    <Command("set-tree", "<title> <group> [label=value...]  describe a container tree (value: number, true/false, a,b list, empty; ~label toggles off)")>
    Public Function Tree(args As String()) As Integer
        Need(args, 2, "set-tree <title> <group> [label=value...]")
        ' The root holds an empty child container and then the group, so the printed tree shows
        ' both an empty and a filled container.
        Dim root As New ContainerContainer(args(0))
        Dim group As New SettingContainer(args(1))
        root.AddContainer(New ContainerContainer(args(0) & " (leer)"))
        root.AddContainer(group)
        For Each spec In args.Skip(2)
            ' The label is the text before the first '=', without a leading '~'. The text is
            ' everything after the first '='. Without any '=', IndexOf returns -1, so the text is
            ' the whole spec: "Name" gives label "Name" and text "Name".
            Dim label = spec.Split("="c)(0).TrimStart("~"c)
            Dim text = spec.Substring(spec.IndexOf("="c) + 1)
            Dim number As Integer
            ' The checks run in order: '~' first, then empty text, an integer, lowercase
            ' true/false, a comma list, and otherwise a string. So "1,2" becomes a list and "True"
            ' becomes a string.
            If spec.StartsWith("~") Then
                group.AddSetting(New Toggleable(Of String)(New StringSetting(label, text), label, False), SettingScope.Local)
            ElseIf text = "" Then
                group.AddString(label)
            ElseIf Integer.TryParse(text, number) Then
                group.AddInt(label, number)
            ElseIf text = "true" OrElse text = "false" Then
                group.AddBoolean(label, Boolean.Parse(text))
            ElseIf text.Contains(",") Then
                group.AddSetting(New ManyOfMany(Of String)(label, text.Split(","c), text.Split(","c)), SettingScope.Local)
            Else
                group.AddString(label, text)
            End If
        Next
        Console.Write(root.GetDetailedInfo())
        Return 0
    End Function

    ''' <summary>
    ''' The runtime's data folder is "data" under the application's base directory.
    ''' </summary>
    Private Function SetupRuntime() As Boolean
        Return Cmd024.SetupSuite(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
    End Function

    <Command("set-param", "<read|write|isset|set|unset> <number> [text] [pool-or-dat-path] [user]  read or flag a DAT parameter through the runtime")>
    Public Function Param(args As String()) As Integer
        Need(args, 2, "set-param <read|write|isset|set|unset> <number> [text] [pool-or-dat-path] [user]")
        ' The command stops with exit code 1 when the runtime does not start.
        If Not SetupRuntime() Then Return 1
        Dim no = Integer.Parse(args(1))
        Dim text = If(args.Length > 2, args(2), "")
        ' A missing pool path or user stays Nothing and is passed on that way.
        Dim poolPath = If(args.Length > 3, args(3), Nothing)
        ' The CType to Integer? keeps an absent user as null instead of 0.
        Dim user = If(args.Length > 4, CType(Integer.Parse(args(4)), Integer?), Nothing)
        Select Case args(0)
            Case "read" : Console.WriteLine("Parameter " & no & ": """ & ParamUtils.ReadParam(no, poolPath, user) & """")
            Case "write" : Console.WriteLine("Written: " & ParamUtils.WriteParam(no, text, poolPath, user))
            ' IsSet may return no value; the null-conditional call then yields Nothing, which
            ' prints as <null>.
            Case "isset" : Console.WriteLine("IsSet: " & If(ParamUtils.IsSet(no, text, poolPath, user)?.ToString(), "<null>"))
            ' Every action other than read, write and isset lands here: "set" passes True, and
            ' "unset" or any other word passes False.
            Case Else : Console.WriteLine("SetTo: " & ParamUtils.SetTo(no, text, args(0) = "set", poolPath, user))
        End Select
        ' After a change the parameter is read again, so the effect shows directly.
        If args(0) <> "read" Then Console.WriteLine("Parameter " & no & " now: """ & ParamUtils.ReadParam(no, poolPath, user) & """")
        Return 0
    End Function

    <Command("set-mask", "<mask-name|mask-id> [save <ziffernwahl:true|false> <default-index> [row...]]  load a mask table and its properties; save rows (cells separated by ';') into the pool")>
    Public Function Mask(args As String()) As Integer
        Need(args, 1, "set-mask <mask-name|mask-id> [save <ziffernwahl> <default-index> [row...]]")
        If Not SetupRuntime() Then Return 1
        Dim id As Integer
        Dim create = args.Length > 1 AndAlso args(1) = "save"
        ' A numeric argument loads the mask by id. Otherwise it is loaded by name, with creation
        ' allowed only for save.
        Dim loader = If(Integer.TryParse(args(0), id), New MaskLoader(Of String())(id), New MaskLoader(Of String())(args(0), create))
        ' Rows stay raw string arrays, and a row with fewer than two cells fails IsRowValid.
        loader.MakeUsefulObject = Function(row) row
        loader.IsRowValid = Function(row) row.Length > 1
        If create Then
            Need(args, 4, "set-mask <mask-name> save <ziffernwahl> <default-index> [row...]")
            ' Each row's index is its position among the row arguments, and its cells are split on
            ' ';'. Example: "a;b;c" fills Col0 to Col2 with Count 3.
            Dim rows = args.Skip(4).Select(Function(r, i) New MaskRow(i, r.Split(";"c))).ToList()
            ' Columns is the widest row's cell count, or 2 when no rows are given. Rows "a;b" and
            ' "x;y;z" give 3.
            Dim meta As New MaskMeta With {.Ziffernwahl = Boolean.Parse(args(2)), .SelectedIndexDefault = Integer.Parse(args(3)),
                .Columns = If(rows.Count = 0, 2, rows.Max(Function(r) r.Count)), .EditEnabled = True}
            loader.SaveMask(rows, meta)
            ' The meta line is updated only after SaveMask has written the rows.
            loader.UpdateMetaLine()
            Console.WriteLine("Saved into " & Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "mas"))
        End If
        ' The rows are read back through the same loader, so saved content is printed as stored.
        For Each row In loader.Load()
            Console.WriteLine(String.Join(" | ", row))
        Next
        For Each prop In loader.GetMaskProperties()
            Console.WriteLine(prop & " = " & loader.GetMaskProperty(Of String)(prop))
        Next
        Return 0
    End Function

    ''' <summary>A row of the mask editor: cells as Col0, Col1, ...</summary>
    Private Class MaskRow
        Inherits DynamicMaskEntry
        ''' <summary>
        ''' Count holds the number of cells, which feeds the Columns calculation in set-mask.
        ''' </summary>
        Public ReadOnly Count As Integer
        Public Sub New(index As Integer, cells As String())
            MyBase.New(index)
            Count = cells.Length
            For i = 0 To cells.Length - 1
                ' The cells go into the inherited dictionary under the keys Col0, Col1 and so on.
                dictionary("Col" & i) = cells(i)
            Next
        End Sub
    End Class

    ''' <summary>What the mask editor hands to SaveMask.</summary>
    Private Class MaskMeta
        Implements IEditMaskDialogMeta
        ''' <summary>
        ''' set-mask sets only Ziffernwahl, SelectedIndexDefault, Columns and EditEnabled. The other
        ''' properties keep their type defaults: Nothing, 0 or False.
        ''' </summary>
        Public Property Name As String Implements IEditMaskDialogMeta.Name
        Public Property Columns As Integer Implements IEditMaskDialogMeta.Columns
        Public Property ColumnsMaxLength As Integer() Implements IEditMaskDialogMeta.ColumnsMaxLength
        Public Property ColCaptions As String() Implements IEditMaskDialogMeta.ColCaptions
        Public Property Ziffernwahl As Boolean Implements IEditMaskDialogMeta.Ziffernwahl
        Public Property SelectedIndexDefault As Integer Implements IEditMaskDialogMeta.SelectedIndexDefault
        Public Property SelectedIndexesDefault As Integer() Implements IEditMaskDialogMeta.SelectedIndexesDefault
        Public Property ColorColIndex As Integer? Implements IEditMaskDialogMeta.ColorColIndex
        Public Property ColumnsValidChars As String() Implements IEditMaskDialogMeta.ColumnsValidChars
        Public Property EditEnabled As Boolean Implements IEditMaskDialogMeta.EditEnabled
        Public Property IsManyOfMany As Boolean Implements IEditMaskDialogMeta.IsManyOfMany
    End Class

    <Command("set-printers", "[printer-name]  default printer, installed printers, trays and duplex of a printer")>
    Public Function Printers(args As String()) As Integer
        Console.WriteLine("Default printer: " & If(PrintInfoHelper.GetDefaultPrinter(), "<none>"))
        Console.WriteLine("Printers: " & String.Join(", ", PrintInfoHelper.GetPrinterNames()))
        ' Without an argument, trays and duplex are queried for the default printer.
        Dim name = If(args.Length > 0, args(0), PrintInfoHelper.GetDefaultPrinter())
        Console.WriteLine("Trays of " & name & ": " & String.Join(", ", PrintInfoHelper.GetPaperTrays(name)))
        Console.WriteLine("Duplex: " & PrintInfoHelper.CanDuplex(name))
        Return 0
    End Function
End Module
