' Provides a lazily created shared trace object for this assembly and Trace extension methods that
' queue each message on a background action thread. The queued action checks the trace object's
' debug flag, prefixes the caller's thread id, and writes the text either whole to the console or
' as rows of 148 characters cut into four columns. A shared lock keeps the rows of one message
' together.
Imports System.Runtime.CompilerServices
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.bu.dms.General

Friend Class xptrace


    Public Shared ReadOnly Property clsDebug As Global.galvolin.common.xptrace.XPTrace
        Get
            ' Created on first access with the init and exception flags combined.
            If m_clsDebug Is Nothing Then m_clsDebug = New Global.galvolin.common.xptrace.XPTrace("dmsInterfaces", XPtraceSysDebug.C_INIT_DEBUG + XPtraceSysDebug.C_EXCEPTION_DEBUG)
            Return m_clsDebug
        End Get
    End Property

    Public Shared Sub ErrorMessage(ex As Exception)
        ' Logged under the exception flag, with the failing method's name and the full exception
        ' text.
        clsDebug.Trace(XPtraceSysDebug.C_EXCEPTION_DEBUG, ex.TargetSite.Name, ex.ToString)
    End Sub

    Private Shared m_clsDebug As Global.galvolin.common.xptrace.XPTrace

End Class

Friend Module xptraceExtensions

    ''' <summary>
    ''' With InvokeAsync set, queued trace actions run off the caller's thread, so Trace returns
    ''' before anything is written.
    ''' </summary>
    Friend _TraceThread As CQueuedActionsThread = New CQueuedActionsThread() With {.InvokeAsync = True}

    Private _TraceLock As Object = New Object

    <System.Diagnostics.DebuggerStepThrough()>
    <Extension()>
    Public Sub Trace(clsDebug As Global.galvolin.common.xptrace.XPTrace, functionname As String, longstring As String)
        Try
            clsDebug.Trace(Nothing, functionname, longstring)
        Catch
            'dummy um items dich ntzu blockieren
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    <Extension()>
    Public Sub Trace(clsDebug As Global.galvolin.common.xptrace.XPTrace, flag As XPtraceSysDebug?, functionname As String)
        clsDebug.Trace(flag, functionname, "")
    End Sub


    <System.Diagnostics.DebuggerStepThrough()>
    <Extension()>
    Public Sub Trace(clsDebug As Global.galvolin.common.xptrace.XPTrace, flag As XPtraceSysDebug?, functionname As String, longstring As String)
        ' Read on the caller's thread before queuing, because inside the action the current thread
        ' is the queue's.
        Dim thid = System.Threading.Thread.CurrentThread.ManagedThreadId

        xptraceExtensions._TraceThread.Enqueue(
            Sub()
                Try
                    Dim debug As Boolean = False
                    ' Keeps the rows of different messages from interleaving if actions run at the
                    ' same time.
                    SyncLock _TraceLock
                        If flag.HasValue Then
                            debug = clsDebug.RADebugFlag(flag.Value)
                            flag = Nothing
                        Else
                            debug = clsDebug.RADebugFlag()
                        End If

                        If debug Then
                            longstring = $"[{thid}] {longstring}"
                            If clsDebug.TraceOutputOption = XPTraceOutput.Console Then
                                clsDebug.Monitor(functionname, longstring)
                            Else
                                ' Backspace characters become spaces before splitting.
                                Dim lines = SplitLinesForTrace(longstring.RANoNothing.RAReplace(Convert.ToChar(8), " "), functionname)
                                For Each item In lines
                                    clsDebug.Monitor(item(0), item(1), item(2), item(3))
                                Next
                            End If
                        End If
                    End SyncLock
                Catch
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' Example: a 200-character line gives two rows; the second 52 characters are padded to 148, so
    ''' that row's first column holds 30 characters, its second holds 22, and the last two are
    ''' empty. The column widths 30, 44, 30 and 44 add up to exactly 148.
    ''' </summary>
    Private Function SplitForTrace(text As String) As IEnumerable(Of String())

        Dim lstLong = text.SplitToEqualPieces(148, True)
        Dim lstPuffer As New List(Of String())(lstLong.Count)

        For Each data As String In lstLong
            Dim lstShort(3) As String

            Dim iSVis = 0
            Dim iVis = 0

            If data.Length < 148 Then
                data = data.PadRight(148)
            End If

            For Each currLen In {30, 44, 30, 44}
                lstShort(iVis) = data.Substring(iSVis, currLen).TrimEnd
                iSVis += currLen
                iVis += 1
            Next

            lstPuffer.Add(lstShort)
        Next

        Return lstPuffer

    End Function

    Private Function SplitLinesForTrace(text As String, functionname As String) As IEnumerable(Of String())

        Dim lstPuffer As New List(Of String())
        ' The function name is padded or cut to exactly 30 characters, so it fills the first
        ' column of the first row only. The text is then split on CRLF, and empty lines are
        ' dropped.
        Dim lines As String() = (functionname.PadRight(30).RALeft(30) & text).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

        For Each line As String In lines
            lstPuffer.AddRange(SplitForTrace(line.Trim))
        Next

        Return lstPuffer

    End Function


End Module
