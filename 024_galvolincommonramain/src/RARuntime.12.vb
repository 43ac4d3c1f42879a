Imports galvolin.common.contracts

Partial Public NotInheritable Class RARuntime

    ''' <summary>
    ''' Whether the pool has reached a conversion state: the states reached stand as numbers in
    ''' HKCU\Software\SELVOLIO\SELVOLIO\Global, value Konvertierungsstand (e.g. "6,12,14").
    ''' </summary>
    Public Function RAbWelcherKonvertierungsStand(stand As Konvertierungsstand) As Boolean
        Dim sStand As String = String.Empty
        Call New RAclsRegistry().QueryUserInformationString("Global", "Konvertierungsstand", sStand)
        Return ("," & Replace(sStand, " ", "") & ",").Contains("," & CInt(stand).ToString() & ",")
    End Function

    ''' <summary>The RMX status of the workstation (glRMX): registry value Global\RMX, a number; none when missing.</summary>
    Private Sub AssignRMX()
        Dim lRMX As Integer = 0
        Call New RAclsRegistry().QueryUserInformationLong("Global", "RMX", lRMX)
        RMX_Definitions.glRMX = CType(lRMX, RARMXStatus)
    End Sub

    ''' <summary>Trace with numbers and other values among the arguments (or one Object array of them): they are traced as text.</summary>
    Friend Sub Trace(debugFlag As XPtraceSysDebug, functionName As String, firstArg As Object, ParamArray args() As Object)
        ' An array handed as the only argument holds the arguments themselves.
        Dim values As IEnumerable(Of Object) = If(TypeOf firstArg Is Object() AndAlso args.Length = 0, DirectCast(firstArg, Object()), {firstArg}.Concat(args))
        Trace(debugFlag, functionName, (From a In values Select CStr(a)).ToArray())
    End Sub

    ''' <summary>Adds a module letter to the module list dat(106) (RMX workstations without licence 2001).</summary>
    Private Sub cs(sModul As String)
        AppendDat(106, sModul)
    End Sub
End Class
