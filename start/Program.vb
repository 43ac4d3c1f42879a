Imports System.Reflection

''' <summary>Marks a Shared Function(args As String()) As Integer of the start as a typed command.</summary>
<AttributeUsage(AttributeTargets.Method)>
Public Class CommandAttribute
    Inherits Attribute

    Public ReadOnly Name As String
    Public ReadOnly Usage As String

    Public Sub New(name As String, usage As String)
        Me.Name = name
        Me.Usage = usage
    End Sub
End Class

''' <summary>The program's start: ./start.sh &lt;command&gt; [args...]; the commands stand in one file a part (CmdNNN.vb).</summary>
Public Module Program

    Public Function Main(args As String()) As Integer
        Dim commands = (From t In GetType(Program).Assembly.GetTypes()
                        From m In t.GetMethods(BindingFlags.Public Or BindingFlags.Static)
                        Let a = m.GetCustomAttribute(Of CommandAttribute)()
                        Where a IsNot Nothing
                        Order By a.Name
                        Select a, m).ToList()
        Dim found = If(args.Length = 0, Nothing, commands.FirstOrDefault(Function(c) String.Equals(c.a.Name, args(0), StringComparison.OrdinalIgnoreCase)))
        If found Is Nothing Then
            If args.Length > 0 Then Console.WriteLine("Unknown command: " & args(0))
            Console.WriteLine("Usage: ./start.sh <command> [args...]")
            For Each c In commands
                Console.WriteLine("  " & c.a.Name.PadRight(24) & " " & c.a.Usage)
            Next
            Return If(args.Length = 0, 0, 2)
        End If
        ' The suite is set up as its main program does (024's runtime on start/data), licence check included.
        If Not Cmd024.SetupSuite(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")) Then Return 1
        Try
            Return CInt(found.m.Invoke(Nothing, New Object() {args.Skip(1).ToArray()}))
        Catch ex As TargetInvocationException
            Console.WriteLine("Error: " & ex.InnerException.GetType().Name & ": " & ex.InnerException.Message)
            Return 1
        End Try
    End Function

    ''' <summary>Stops a command whose arguments are missing.</summary>
    Public Sub Need(args As String(), count As Integer, usage As String)
        If args.Length < count Then Throw New ArgumentException("usage: " & usage)
    End Sub
End Module
