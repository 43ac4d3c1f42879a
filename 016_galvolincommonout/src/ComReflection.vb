' Wraps a COM object for late-bound access: either a new instance created from a ProgID or an
' object handed in, with properties read and written by name through Type.InvokeMember. Derived
' classes build typed members on top of the protected PropertyValue indexer and PropertyRef. Both
' accessors act on BaseInstance and ClassType held by the base class; while BaseInstance is
' Nothing, reads yield Nothing and writes do nothing. Accessor failures are traced only when the
' COM automation debug flag is on, and are always rethrown.
Imports galvolin.common.ramain

Public MustInherit Class COMReflection
    Inherits MyReflectionBase

    Public Sub New(ByVal AssemblyName As String, ByVal ClassName As String)
        MyBase.New()

        Try
            ' The ProgID is the two arguments joined by a dot, e.g. "Lib" and "Cls" give
            ' "Lib.Cls"; an unregistered ProgID makes GetTypeFromProgID return Nothing, so
            ' CreateInstance then throws and lands in the catch.
            Help.clsDebug.Monitor("CComReflection", String.Format("New({0}, {1})", AssemblyName, ClassName))

            ' Klassentyp holen
            Me.ClassType = Type.GetTypeFromProgID(AssemblyName & "." & ClassName)
            ' Instanz erzeugen
            Me.BaseInstance = Activator.CreateInstance(Me.ClassType)
        Catch ex As System.Exception
            ' Fehler anzeigen
            Helper.ErrorMessage(ex, True)
            ' The error is shown and then rethrown, so a failed COM creation never yields a usable
            ' wrapper.
            Throw
        End Try
    End Sub

    Public Sub New(ByVal ObjectInstance As Object)
        MyBase.New(ObjectInstance)
    End Sub

    Protected Default Overrides Property PropertyValue(ByVal propertyName As String) As Object
        Get
            Try
                If Me.BaseInstance IsNot Nothing Then
                    ' IgnoreCase lets callers name the property in any casing; the call is
                    ' dispatched late-bound against the COM object.
                    Return Me.ClassType.InvokeMember(propertyName, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.GetProperty Or System.Reflection.BindingFlags.IgnoreCase, Nothing, Me.BaseInstance, Nothing)
                Else
                    Return Nothing
                End If
            Catch ex As System.Exception
                If Help.clsDebug.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.I_XCOMAutomation_Property) Then Help.clsDebug.Monitor("PropertyValue Get", NameOf(COMReflection), propertyName.RANoNothing(), ex.Message)
                Throw
            End Try
        End Get
        Set(ByVal value As Object)
            Try
                If Me.BaseInstance IsNot Nothing Then
                    ' PutDispProperty assigns by value, the counterpart of a VB Let; PropertyRef
                    ' uses PutRefDispProperty instead.
                    Me.ClassType.InvokeMember(propertyName, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.PutDispProperty Or System.Reflection.BindingFlags.IgnoreCase, Nothing, Me.BaseInstance, New Object() {value})
                End If
            Catch ex As System.Exception
                If Help.clsDebug.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.I_XCOMAutomation_Property) Then Help.clsDebug.Monitor("PropertyValue Set", NameOf(COMReflection), propertyName.RANoNothing(), ex.Message)
                Throw
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Reads exactly like PropertyValue; only the setter differs, assigning an object reference (VB
    ''' Set semantics) rather than a value.
    ''' </summary>
    Protected Property PropertyRef(ByVal propertyName As String) As Object
        Get
            Try
                If Me.BaseInstance IsNot Nothing Then
                    Return Me.ClassType.InvokeMember(propertyName, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.GetProperty Or System.Reflection.BindingFlags.IgnoreCase, Nothing, Me.BaseInstance, Nothing)
                Else
                    Return Nothing
                End If
            Catch ex As System.Exception
                If Help.clsDebug.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.I_XCOMAutomation_Property) Then Help.clsDebug.Monitor("PropertyRef Get", NameOf(COMReflection), propertyName.RANoNothing(), ex.Message)
                Throw
            End Try
        End Get
        Set(ByVal value As Object)
            Try
                If Me.BaseInstance IsNot Nothing Then
                    Me.ClassType.InvokeMember(propertyName, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.PutRefDispProperty Or System.Reflection.BindingFlags.IgnoreCase, Nothing, Me.BaseInstance, New Object() {value})
                End If
            Catch ex As System.Exception
                If Help.clsDebug.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.I_XCOMAutomation_Property) Then Help.clsDebug.Monitor("PropertyRef Set", NameOf(COMReflection), propertyName.RANoNothing(), ex.Message)
                Throw
            End Try
        End Set
    End Property

End Class
