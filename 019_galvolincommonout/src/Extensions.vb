Imports System.Runtime.CompilerServices
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace

Module Extensions
  ''' <summary>
  ''' One shared lock, so messages from different threads are written whole and never interleaved
  ''' line by line.
  ''' </summary>
  Private _TraceLock As New Object

  <Extension()>
  Public Sub Trace(clsDebug As xptrace.XPTrace, functionname As String, longstring As String)
    ' Without a flag, the general RADebugFlag() decides whether to trace.
    Trace(clsDebug, Nothing, functionname, longstring)
  End Sub


  <Extension()>
  Public Sub Trace(clsDebug As xptrace.XPTrace, flag As XPtraceSysDebug?, functionname As String, longstring As String)
    ' Any exception is swallowed and the message is dropped, including a Nothing functionname in
    ' the split path.
    Try
      Dim bDebug As Boolean = False

      SyncLock (_TraceLock)
        If flag.HasValue Then
          bDebug = clsDebug.RADebugFlag(CType(flag, XPtraceSysDebug))
          flag = Nothing
        Else
          bDebug = clsDebug.RADebugFlag()
        End If

        If bDebug Then
          ' The thread id prefix, e.g. "[12] text", tells messages from concurrent threads
          ' apart.
          longstring = String.Format("[{0}] {1}", Threading.Thread.CurrentThread.ManagedThreadId, longstring)

          If xptrace.XPTrace.TraceOutputOption = XPTraceOutput.TraceClient Then
            'Output Trace Client outputs max 255 characters per message
            clsDebug.Monitor(functionname, longstring)
          Else
            'old Output option, "best" responding output over TraceEventService
            Dim lines = Extensions.SplitLinesForTrace(longstring.RANoNothing().RAReplace({Convert.ToChar(8)}, " "), functionname)
            ' Backspace (char 8) has been replaced by a space before splitting; each line goes
            ' out as four columns.
            For Each line In lines
              clsDebug.Monitor(line(0), line(1), line(2), line(3))
            Next
          End If
        End If
      End SyncLock
    Catch
      'need to absorb all exceptions of this function, because it can be called from vbScript, which can blow the server 
      'I really do not like this approach. The Trace() function should be the last one which must run proof!
    End Try
  End Sub

  Private Function SplitForTrace(text As String) As IEnumerable(Of String())

    ' Pieces of up to 148 characters, the sum of the four column widths.
    Dim l As List(Of String) = text.SplitToEqualPieces(148, True)

    Dim result As New List(Of String())(l.Count)
    For Each line In l
      'split each line. Note this already ensures, that the error text does not exceed 148 characters =>
      'if it contains many % it will be truncated
      Dim linevalues As String() = New String(3) {}
      Dim i = 0
      Dim j = 0
      ' Short pieces are padded so every Substring below stays in range; only the first 148
      ' characters of a piece are used.
      If line.Length < 148 Then
        line = line.PadRight(148)
      End If
      ' 30+44+30+44 = 148: the columns start at 0, 30, 74 and 104, and each is trimmed at the
      ' end.
      For Each splitsize In {30, 44, 30, 44}
        linevalues(j) = line.Substring(i, splitsize).TrimEnd()
        i += splitsize
        j += 1
      Next
      result.Add(linevalues)
    Next
    Return result
  End Function

  Private Function SplitLinesForTrace(text As String, functionname As String) As IEnumerable(Of String())

    Dim result As New List(Of String())
    ' The function name is padded to 30 characters and put in front of the text, so only the
    ' first CRLF line carries it. Empty lines are dropped.
    For Each line In (RALeft(functionname.PadRight(30), 30) + text).Split(New String() {ControlChars.CrLf}, StringSplitOptions.RemoveEmptyEntries)
      result.AddRange(SplitForTrace(line.Trim))
    Next

    Return result
  End Function

End Module
