Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' There is no COM here: CreateObject makes the program's own class whose ProgId attribute or full name
''' fits the name, from the assemblies loaded or beside the program (an assembly named like a prefix of it).
''' Calls in this namespace find this function before Microsoft.VisualBasic's, so they need no change.
''' </summary>
Public Module ComObjects

    Public Function CreateObject(ProgId As String, Optional ServerName As String = "") As Object
        Dim parts = ProgId.Split("."c)
        For i = parts.Length - 1 To 1 Step -1
            Dim file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, String.Join(".", parts, 0, i) & ".dll")
            If IO.File.Exists(file) Then
                Try
                    Assembly.LoadFrom(file)
                Catch ex As Exception
                End Try
            End If
        Next
        For Each asm In AppDomain.CurrentDomain.GetAssemblies()
            Dim byName = asm.GetType(ProgId, False, True)
            If byName IsNot Nothing Then Return Activator.CreateInstance(byName)
        Next
        For Each asm In AppDomain.CurrentDomain.GetAssemblies()
            Dim types As Type()
            Try
                types = asm.GetTypes()
            Catch ex As ReflectionTypeLoadException
                types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
            For Each t In types
                Dim attr = t.GetCustomAttributes(GetType(ProgIdAttribute), False).Cast(Of ProgIdAttribute)().FirstOrDefault()
                If attr IsNot Nothing AndAlso String.Equals(attr.Value, ProgId, StringComparison.OrdinalIgnoreCase) Then
                    Return Activator.CreateInstance(t)
                End If
            Next
        Next
        Return Interaction.CreateObject(ProgId, ServerName)
    End Function
End Module
