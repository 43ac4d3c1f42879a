' Extension helpers for Windows Forms controls, ADO.NET commands, trace output and sequence and
' dictionary handling. All Trace overloads lead into the four-argument one. Under a shared lock,
' it checks the debug flag and adds the thread id. It then either writes the text in one call or,
' through SplitLinesForTrace and SplitForTrace, breaks it into rows of four fixed-width columns.
' The Flatten overloads recurse through a child selector to list a tree as one sequence.
Imports galvolin.ui
Imports galvolin.common.ramain
Imports System.Runtime.CompilerServices
Imports System.Data.Common
Module modExtensions

    <Extension>
    Public Function GetXPButton(XPsAbschluss1 As XPSAbschluss, sText As String) As XPButton
        ' Matches the exact XPButton type, so subclasses are skipped, and returns the first button
        ' whose text matches. With no match the loop ends and the function returns Nothing.
        For Each ctl As Control In XPsAbschluss1.Controls
            If ctl.GetType = GetType(XPButton) Then
                If CType(ctl, XPButton).Text = sText Then
                    Return ctl
                End If
            End If
        Next
    End Function
    <Extension>
    Public Function GetTabPageIndex(TabCtrl As TabControl, sTabAnzeige As String) As Integer
        ' Index counts pages in order, and -1 remains when no page text matches. For example,
        ' searching "B" among pages "A","B" returns 1.
        Dim Index As Integer = 0
        Dim CorrectIndex As Integer = -1
        For Each tp As TabPage In TabCtrl.TabPages
            If tp.Text = sTabAnzeige Then
                CorrectIndex = Index
                Exit For
            End If
            Index += 1
        Next
        Return CorrectIndex
    End Function

    <Extension>
    Public Function AddParameter(cmd As DbCommand, parameterName As String, parameterValue As Object) As DbParameter
        ' The parameter comes from the command's own provider, so its type fits that provider. It
        ' is returned so callers can set further properties.
        Dim param As DbParameter = cmd.CreateParameter()
        param.ParameterName = parameterName
        param.Value = parameterValue
        cmd.Parameters.Add(param)
        Return param
    End Function
    ''' <summary>
    ''' Shared by every Trace call so that the flag check and all rows of one message are written
    ''' without lines from other threads between them.
    ''' </summary>
    Private _TraceLock As New Object


    <DebuggerStepThrough()> <Extension()> Public Sub Trace(clsDebug As common.xptrace.XPTrace, functionname As String, longstring As String)
        Try
            ' Passes no flag, so the parameterless RADebugFlag decides, and any exception is
            ' swallowed.
            Trace(clsDebug, Nothing, functionname, longstring)
        Catch
        End Try
    End Sub


    <DebuggerStepThrough()> <Extension()> Public Sub Trace(clsDebug As common.xptrace.XPTrace, flag As common.contracts.XPtraceSysDebug?, functionname As String)
        Trace(clsDebug, flag, functionname, "")
    End Sub

    <DebuggerStepThrough()> <Extension()> Public Sub Trace(clsDebug As common.xptrace.XPTrace, flag As common.contracts.XPtraceSysDebug?, functionname As String, longstring As String)
        ' Read before the lock, so the id is that of the calling thread.
        Dim ourThreadId As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
        Try
            Dim bTraceFlag As Boolean = False

            SyncLock _TraceLock
                If flag.HasValue Then
                    bTraceFlag = clsDebug.RADebugFlag(flag)
                Else
                    bTraceFlag = clsDebug.RADebugFlag()
                End If
                If bTraceFlag Then
                    ' For example, thread 7 and text "abc" give "[7] abc".
                    longstring = $"[{ourThreadId}] {longstring}"
                    If galvolin.common.xptrace.XPTrace.TraceOutputOption = common.xptrace.XPTraceOutput.FILE_SYNCHRONOUS Then
                        clsDebug.Monitor(functionname, longstring)
                    Else
                        ' Backspace characters become spaces before the text is split into
                        ' four-column rows.
                        Dim columns As IEnumerable(Of String()) = SplitLinesForTrace(longstring.RANoNothing().RAReplace(New Char() {Convert.ToChar(8)}, " "), functionname)


                        For Each traceCell As String() In columns
                            clsDebug.Monitor(traceCell(0), traceCell(1), traceCell(2), traceCell(3))
                        Next
                    End If
                End If
            End SyncLock
        Catch
        End Try
    End Sub


    Private Function SplitForTrace(text As String) As IEnumerable(Of String())
        ' Pieces are at most 148 characters long, which is the sum of the column widths
        ' 30+44+30+44.
        Dim pieces As List(Of String) = galvolin.common.ramain.StringExtensions.SplitToEqualPieces(text, 148, True)
        Dim result As New List(Of String())(pieces.Count)
        For Each piece In pieces
            Dim columns As String() = CType(Array.CreateInstance(GetType(String), 4), String())
            Dim sliceStartIndex As Integer = 0
            Dim sliceIndex As Integer = 0
            ' Padding makes every Substring below stay in range for short pieces.
            If piece.Length < 148 Then
                piece = piece.PadRight(148)
            End If
            ' A 148-character piece gives columns from characters 0–29, 30–73, 74–103 and 104–147,
            ' each trimmed at the end.
            For Each sliceLen As Integer In {30, 44, 30, 44}
                columns(sliceIndex) = piece.Substring(sliceStartIndex, sliceLen).TrimEnd()
                sliceStartIndex = sliceStartIndex + sliceLen
                sliceIndex += 1
            Next
            result.Add(columns)
        Next
        Return result
    End Function

    Private Function SplitLinesForTrace(text As String, functionname As String) As IEnumerable(Of String())
        Dim result As New List(Of String())

        ' The function name is padded or cut to 30 characters and put before the text, so it fills
        ' the first column of the first line only. Lines are then split on CRLF, and empty lines
        ' are dropped.
        Dim splitted As String() = (galvolin.common.ramain.StringExtensions.RALeft(functionname.PadRight(30), 30) & text).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        For Each x As String In splitted
            result.AddRange(SplitForTrace(x.Trim))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Flattens an ienumerable of T with selector of ienumerable of T to provide navigation to children
    ''' </summary>
    ''' <param name="childPropertySelector">funtion to select navigation property to children</param>
    <Extension>
    Public Function Flatten(Of T)(source As IEnumerable(Of T), childPropertySelector As Func(Of T, IEnumerable(Of T))) As IEnumerable(Of T)
        ' DefaultIfEmpty turns an empty source into one default element, which is then passed to
        ' the selector and included.
        Return If(source Is Nothing, New T() {}, Flatten(
                 source.DefaultIfEmpty(),
                 Function(itemBeingFlattened As T, objectsBeingFlattened As IEnumerable(Of T)) childPropertySelector(itemBeingFlattened)))
    End Function

    ''' <summary>
    ''' Selector version that also receives the source sequence as second argument
    ''' </summary>
    <Extension>
    Public Function Flatten(Of T)(source As IEnumerable(Of T), childPropertySelector As Func(Of T, IEnumerable(Of T), IEnumerable(Of T))) As IEnumerable(Of T)
        ' Yields the source items first, then the descendants of each item whose children are not
        ' Nothing. For example, A→B→C yields A, B, C. Evaluation is lazy, and the selector runs
        ' twice per item.
        Return If(source Is Nothing,
                  New T() {},
                  source.Concat(
                      source _
                        .Where(Function(item) childPropertySelector(item, source) IsNot Nothing) _
                        .SelectMany(Function(itemBeingFlattened) Flatten(childPropertySelector(itemBeingFlattened, source), childPropertySelector))
              ))
    End Function

    <Extension>
    Public Sub ForEach(Of T)(source As IEnumerable(Of T), action As Action(Of T))
        ' Runs at once over the whole sequence, unlike the lazy Flatten.
        For Each element As T In source
            action(element)
        Next
    End Sub

    <Extension>
    Public Function GetValueOrDefault(Of TKey, TValue)(
        ByVal dic As IDictionary(Of TKey, TValue),
        ByVal key As TKey,
        ByVal defaultValue As TValue) As TValue

        Dim value As TValue = Nothing
        ' Returns defaultValue only when the key is absent, and a stored value even if that value
        ' is Nothing.
        Return If(dic.TryGetValue(key, value), value, defaultValue)
    End Function
End Module
