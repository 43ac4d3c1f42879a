' Loads a .NET type from an assembly file by name, creates an instance and exposes its public
' instance properties by name through reflection, for derived wrapper classes. Relative assembly
' paths are resolved against the runtime's program directory before Assembly.LoadFrom. The
' constructors differ in how failures surface: the plain and argument-taking ones report and
' swallow errors, while the overload with throwException rethrows on request. ExecuteStaticMethod
' calls a method without creating any instance.
Imports System.IO
Imports System.Reflection
Imports galvolin.common.ramain

Public MustInherit Class NetReflection
    Inherits MyReflectionBase

    Public Sub New(ByVal AssemblyName As String, ByVal ClassName As String)
        MyBase.New()

        Try
            ' Example: "Lib.dll" becomes the program directory combined with "Lib.dll"; a rooted
            ' path such as one starting with a drive letter is used as is.
            If (Not System.IO.Path.IsPathRooted(AssemblyName)) Then
                AssemblyName = System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, AssemblyName)
            End If

            Help.clsDebug.Monitor(NameOf(NetReflection), String.Format("New({0}, {1})", AssemblyName, ClassName))

            Dim asm As Assembly = System.Reflection.Assembly.LoadFrom(AssemblyName)
            ' The two True arguments make a missing type throw instead of returning Nothing and
            ' match the type name without regard to case.
            Me.ClassType = asm.GetType(ClassName, True, True)

            Me.BaseInstance = Activator.CreateInstance(Me.ClassType)
        Catch ex As System.Exception
            ' The error is reported and swallowed, so construction completes even when loading or
            ' creation failed, without BaseInstance having been assigned here.
            Helper.ErrorMessage(ex)
        End Try
    End Sub

    Public Sub New(ByVal AssemblyName As String, ByVal ClassName As String, ByVal throwException As Boolean)
        MyBase.New()

        Try
            If (Not System.IO.Path.IsPathRooted(AssemblyName)) Then
                AssemblyName = System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, AssemblyName)
            End If

            Help.clsDebug.Monitor("CReflection", String.Format("New({0}, {1})", AssemblyName, ClassName))

            Dim asm As Assembly = System.Reflection.Assembly.LoadFrom(AssemblyName)
            Me.ClassType = asm.GetType(ClassName, True, True)

            Me.BaseInstance = Activator.CreateInstance(Me.ClassType)
        Catch ex As System.Exception
            Helper.ErrorMessage(ex, throwException)
            ' With throwException False this behaves like the plain constructor; with True the
            ' caller receives the original exception.
            If throwException Then Throw
        End Try
    End Sub

    Public Sub New(ByVal AssemblyName As String, ByVal ClassName As String, ByVal args As Object())
        MyBase.New()

        Try
            If (Not System.IO.Path.IsPathRooted(AssemblyName)) Then
                AssemblyName = System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, AssemblyName)
            End If

            Help.clsDebug.Monitor(NameOf(NetReflection), String.Format("New({0}, {1})", AssemblyName, ClassName))

            Dim asm As Assembly = System.Reflection.Assembly.LoadFrom(AssemblyName)
            Me.ClassType = asm.GetType(ClassName, True, True)

            ' CreateInstance picks the public constructor whose parameters match the types in
            ' args.
            Me.BaseInstance = Activator.CreateInstance(Me.ClassType, args)
        Catch ex As System.Exception
            Helper.ErrorMessage(ex)
        End Try
    End Sub

    Public Sub New(ByVal ObjectInstance As Object)
        MyBase.New(ObjectInstance)
    End Sub

    Protected Default Overrides Property PropertyValue(ByVal propertyName As String) As Object
        Get
            Try
                If Me.BaseInstance IsNot Nothing Then
                    ' Unlike the COM wrapper the lookup is case-sensitive; an unknown name makes
                    ' GetProperty return Nothing, so GetValue throws and the exception is logged
                    ' and rethrown.
                    Return Me.ClassType.GetProperty(propertyName, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance).GetValue(Me.BaseInstance, Nothing)
                Else
                    Return Nothing
                End If
            Catch ex As System.Exception
                If Help.clsDebug.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.I_XCOMAutomation_Property) Then Help.clsDebug.Monitor("PropertyValue Get", NameOf(NetReflection), propertyName.RANoNothing(), ex.Message)
                Throw
            End Try
        End Get
        Set(ByVal value As Object)
            Try
                ' Property-Info
                Dim pi As System.Reflection.PropertyInfo = Nothing

                If Me.BaseInstance IsNot Nothing Then
                    ' PropertyInfo holen
                    pi = Me.ClassType.GetProperty(propertyName, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)

                    ' Wert zuweisen
                    If pi IsNot Nothing Then
                        ' A property name that does not exist is skipped silently here, whereas
                        ' the getter throws for it.
                        pi.SetValue(Me.BaseInstance, value, Nothing)
                    End If
                End If
            Catch ex As System.Exception
                If Help.clsDebug.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.I_XCOMAutomation_Property) Then Help.clsDebug.Monitor("PropertyValue Set", NameOf(NetReflection), propertyName.RANoNothing(), ex.Message)
                Throw
            End Try
        End Set
    End Property

    Public Shared Function ExecuteStaticMethod(ByVal DLL As String, ByVal Classname As String, ByVal methodname As String, ByVal args() As Object) As Object
        Try
            If (Not System.IO.Path.IsPathRooted(DLL)) Then
                DLL = System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, DLL)
            End If

            Dim asm As Assembly = System.Reflection.Assembly.LoadFrom(DLL)
            Dim tp As Type = asm.GetType(Classname, True, True)

            ' No target object is passed, so only static methods can succeed; naming an instance
            ' method fails although the Instance flag is set.
            Return tp.InvokeMember(methodname, BindingFlags.InvokeMethod Or BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public, Nothing, Nothing, args)
        Catch ex As System.Exception
            If Help.clsDebug.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.I_XCOMAutomation_Property) Then Help.clsDebug.Monitor("PropertyValue Set", NameOf(NetReflection), methodname.RANoNothing(), ex.Message)
            Throw
        End Try
    End Function

End Class
