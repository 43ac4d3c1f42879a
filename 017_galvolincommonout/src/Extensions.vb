' Adds Trace extension methods to XPTrace that write a function name and a message to the monitor,
' but only when the relevant debug flag is on. In Monitor output mode the message goes out in one
' call. Otherwise it is cut into chunks of 40 characters, each sent by its own Monitor call, with
' the function name attached only to the first chunk.
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Module Extensions
    <System.Runtime.CompilerServices.Extension()>
    Public Sub Trace(ByVal clsDebug As xptrace.XPTrace, ByVal functionname As String, ByVal longstring As String)
        ' Passing Nothing as the flag makes the other overload test the parameterless RADebugFlag
        ' instead of a specific flag.
        Trace(clsDebug, Nothing, functionname, longstring)
    End Sub


    <System.Runtime.CompilerServices.Extension()>
    Public Sub Trace(ByVal clsDebug As xptrace.XPTrace,
                                ByVal flag As XPtraceSysDebug?, ByVal functionname As String, ByVal longstring As String)
        Dim ltracing As Boolean = False
        If flag.HasValue Then
            ltracing = clsDebug.RADebugFlag(flag.Value)
            flag = Nothing
        Else
            ltracing = clsDebug.RADebugFlag()
        End If

        If ltracing Then

            If xptrace.XPTrace.TraceOutputOption = XPTraceOutput.Monitor Then
                clsDebug.Monitor(functionname, longstring)
                Exit Sub
            End If

            ' Example: a 95-character message gives chunks of 40, 40 and 15, and an 80-character
            ' one gives two chunks of 40. An empty message produces one fixed placeholder line, so
            ' the call still shows up.
            Dim s As String = longstring.RANoNothing
            Dim l As String = Nothing
            Dim lexit As Boolean
            Do
                lexit = False
                If Not String.IsNullOrEmpty(s) Then
                    If s.Length > 40 Then
                        l = s.RALeft(40)
                        s = s.Substring(40)
                    Else
                        l = s
                        lexit = True
                    End If
                Else
                    If l Is Nothing Then l = "<<<<<Leer>>>>>"
                    lexit = True
                End If

                If Not String.IsNullOrEmpty(l) Then clsDebug.Monitor(functionname, l)
                ' Cleared after the first chunk so that continuation lines are logged without the
                ' function name.
                functionname = ""
            Loop Until lexit
        End If
    End Sub
End Module
