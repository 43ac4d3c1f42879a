' Wraps an object, usually a COM object, and reaches its methods and properties by name through
' late-bound Type.InvokeMember calls. MyReflectionBase holds the instance and its Type, runs
' methods by name, and handles disposal. It leaves the name-based PropertyValue indexer to derived
' classes. COMReflection either creates the object from a ProgID or wraps an existing one. It
' reads properties with GetProperty and writes them either by value (PutDispProperty) or by
' reference (PutRefDispProperty). After Dispose both fields are Nothing, so method calls and
' property reads return Nothing and writes do nothing.
#Region "Imports"

Imports System
Imports System.Linq
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports galvolin.common.i18n
Imports galvolin.common
Imports galvolin.common.contracts
Imports Microsoft.VisualBasic
Imports System.Linq.Enumerable

#End Region 'Imports

Public MustInherit Class MyReflectionBase
    Implements IDisposable


#Region "Member Variablen"

    ''' <summary>
    ''' The wrapped instance passed as the target to every InvokeMember call. Every member checks it
    ''' for Nothing before using ClassType.
    ''' </summary>
    Dim _Class As Object = Nothing
    ''' <summary>
    ''' The Type that every InvokeMember call is made on. For COM objects it comes from the instance
    ''' or the ProgID, not from a compiled .NET class.
    ''' </summary>
    Dim _Classtype As Type = Nothing

#End Region 'Member Variablen

#Region "Konstruktoren und Destruktoren"
    ''' <summary>
    ''' Leaves both fields empty so that a derived constructor can fill them through ClassType and
    ''' BaseInstance, as the ProgID constructor of COMReflection does.
    ''' </summary>
    Sub New()
    End Sub


    ''' <summary>
    ''' A Nothing ObjectInstance fails at GetType. The error is traced when exception tracing is on
    ''' and is then rethrown, so no half-built wrapper is returned.
    ''' </summary>
    Sub New(ByVal ObjectInstance As Object)
        Try
            _Classtype = ObjectInstance.GetType
            _Class = ObjectInstance
        Catch ex As Exception
            If clsDebug.RADebugFlag(XPtraceSysDebug.RATraceException) Then
                clsDebug.Monitor("CReflection", "New", ex.Message)
            End If
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Runs only when Dispose was never called, because Dispose() suppresses finalization.
    ''' </summary>
    Protected Overrides Sub Finalize()

        Dispose(True)

    End Sub

#End Region 'Konstruktoren und Destruktoren

#Region "Properties"

    Protected Property ClassType() As Type
        Get
            Return _Classtype
        End Get

        Set(ByVal value As Type)
            _Classtype = value
        End Set
    End Property

    Public Property BaseInstance() As Object
        Get
            Return _Class
        End Get
        Protected Friend Set(ByVal value As Object)
            _Class = value
        End Set
    End Property

    ''' <summary>
    ''' A property that yields Nothing reads as False. Otherwise CBool converts the value, so a COM
    ''' -1 or the string "True" both give True.
    ''' </summary>
    Protected Property PropertyValueBoolean(ByVal PropertyName As String) As Boolean
        Get
            Dim propValue As Object = PropertyValue(PropertyName)
            If propValue Is Nothing Then Return False
            Return CBool(propValue)
        End Get

        Set(ByVal value As Boolean)
            PropertyValue(PropertyName) = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing becomes 0 here because Integer has no null. CInt rounds to even, so a COM value of
    ''' 2.5 reads as 2 and 3.5 as 4.
    ''' </summary>
    Protected Property PropertyValueInteger(ByVal PropertyName As String) As Integer
        Get
            Dim propValue As Object = PropertyValue(PropertyName)
            If propValue Is Nothing Then Return Nothing
            Return CInt(propValue)
        End Get

        Set(ByVal value As Integer)
            PropertyValue(PropertyName) = value
        End Set
    End Property

#End Region 'Properties

#Region "abstrakte Properties"

    ''' <summary>
    ''' Marked Default so that derived code can read or write a property as Me("Name"). The typed
    ''' wrappers above route all their work through it.
    ''' </summary>
    Default Protected MustOverride Property PropertyValue(ByVal propertyName As String) As Object

#End Region 'abstrakte Properties

#Region "Methode"

    ''' <summary>
    ''' Matches the method name case-insensitively among public instance and static members and
    ''' passes args through as the call's parameters. It returns Nothing without invoking anything
    ''' once there is no instance, for example after Dispose. Invocation errors are traced and
    ''' rethrown.
    ''' </summary>
    Public Function ExecuteMethod(ByVal methodName As String, ByVal ParamArray args() As Object) As Object
        If _Class IsNot Nothing Then
            Try
                Return _Classtype.InvokeMember(methodName, Reflection.BindingFlags.InvokeMethod _
                                                      Or Reflection.BindingFlags.IgnoreCase _
                                                      Or Reflection.BindingFlags.Public _
                                                      Or Reflection.BindingFlags.Instance _
                                                      Or Reflection.BindingFlags.Static, _
                                                      Nothing, _Class, args)
            Catch ex As Exception
                If clsDebug.RADebugFlag(XPtraceSysDebug.RATraceException) Then
                    clsDebug.Monitor("ExecuteMethod", "COMReflection", ex.Message)
                End If
                Throw ex
            End Try
        Else
            Return Nothing
        End If
    End Function

#End Region 'Methode

#Region "IDisposable Support "


    ''' <summary>
    ''' The body runs at most once, guarded by disposedValue. Errors from disposing the wrapped
    ''' object are swallowed so that both fields are still cleared afterwards.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Try
                    Dim disp As IDisposable = TryCast(_Class, IDisposable)
                    If disp IsNot Nothing Then
                        disp.Dispose()
                        disp = Nothing
                    End If
                Catch
                End Try
                _Class = Nothing
                _Classtype = Nothing
            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "

    ' IDisposable
    Private disposedValue As Boolean = False ' Dient zur Erkennung redundanter Aufrufe.

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster korrekt zu implementieren.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Stops Finalize from running the disposal a second time.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region 'IDisposable Support

End Class

Public MustInherit Class COMReflection
    Inherits MyReflectionBase


#Region "neue Methode"

    ''' <summary>
    ''' The ProgID is AssemblyName &amp; "." &amp; ClassName, so "MyLib" and "Converter" look up
    ''' "MyLib.Converter" in the registry. If no class is registered under that ProgID, the lookup
    ''' yields Nothing and an ArgumentNullException naming the ProgID is thrown. Otherwise Activator
    ''' starts a new instance.
    ''' </summary>
    Sub New(ByVal AssemblyName As String, ByVal ClassName As String)
        MyBase.New()
        Try
            ClassType = Type.GetTypeFromProgID(AssemblyName & "." & ClassName)
            If ClassType Is Nothing Then
                Dim al As ArgumentNullException = New ArgumentNullException(AssemblyName & "." & ClassName & " ist nicht registriert")
                ErrorMessage(al, True)
                Throw al
            Else
                BaseInstance = Activator.CreateInstance(ClassType)
            End If
        Catch ex As Exception
            ErrorMessage(ex, True)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Wraps an object the caller already holds instead of creating one.
    ''' </summary>
    Sub New(ByVal ObjectInstance As Object)
        MyBase.New(ObjectInstance)
    End Sub

#End Region 'neue Methode

#Region "override Methode"

    ''' <summary>
    ''' The getter reads with no index arguments. The setter passes value as the only argument, so
    ''' this form suits non-indexed, value-typed properties.
    ''' </summary>
    Default Protected Overrides Property PropertyValue(ByVal propertyName As String) As Object
        Get
            If BaseInstance IsNot Nothing Then
                Return ClassType.InvokeMember(propertyName, _
                                          Reflection.BindingFlags.GetProperty _
                                            Or Reflection.BindingFlags.IgnoreCase _
                                            Or Reflection.BindingFlags.Public _
                                            Or Reflection.BindingFlags.Instance, _
                                            Nothing, BaseInstance, Nothing)
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal value As Object)
            If BaseInstance IsNot Nothing Then
                ClassType.InvokeMember(propertyName, _
                                   Reflection.BindingFlags.PutDispProperty _
                                   Or Reflection.BindingFlags.IgnoreCase _
                                   Or Reflection.BindingFlags.Public _
                                   Or Reflection.BindingFlags.Instance, _
                                   Nothing, BaseInstance, New Object() {value})

            End If
        End Set
    End Property

    ''' <summary>
    ''' Writes through PutRefDispProperty, which assigns by reference. This is the form for
    ''' properties that take an object reference rather than a copied value.
    ''' </summary>
    Protected Overloads Property PropertyRef(ByVal propertyName As String) As Object
        Get
            If BaseInstance IsNot Nothing Then
                Return ClassType.InvokeMember(propertyName, _
                                          Reflection.BindingFlags.GetProperty _
                                             Or Reflection.BindingFlags.IgnoreCase _
                                            Or Reflection.BindingFlags.Public _
                                            Or Reflection.BindingFlags.Instance, _
                                            Nothing, BaseInstance, Nothing)
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal value As Object)
            If BaseInstance IsNot Nothing Then
                ClassType.InvokeMember(propertyName, _
                                   Reflection.BindingFlags.PutRefDispProperty _
                                   Or Reflection.BindingFlags.IgnoreCase _
                                   Or Reflection.BindingFlags.Public _
                                   Or Reflection.BindingFlags.Instance, _
                                   Nothing, BaseInstance, New Object() {value})

            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes indexed properties, where Args holds the index values.
    ''' </summary>
    Default Protected Overloads Property PropertyValue(ByVal propertyName As String, _
    ByVal Args() As Object) As Object
        Get
            If BaseInstance IsNot Nothing Then
                Return ClassType.InvokeMember(propertyName, _
                                          Reflection.BindingFlags.GetProperty _
                                            Or Reflection.BindingFlags.IgnoreCase _
                                            Or Reflection.BindingFlags.Public _
                                            Or Reflection.BindingFlags.Instance, _
                                            Nothing, BaseInstance, Args)
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal value As Object)
            If BaseInstance IsNot Nothing Then
                ' Args must not be Nothing here, because the List constructor rejects it. The new
                ' value is appended after the index arguments because a COM property put takes the
                ' value last, so Args {2} with value "x" is sent as {2, "x"}.
                Dim list As List(Of Object) = New List(Of Object)(Args)
                list.Add(value)
                ClassType.InvokeMember(propertyName, _
                                   Reflection.BindingFlags.PutDispProperty _
                                   Or Reflection.BindingFlags.IgnoreCase _
                                   Or Reflection.BindingFlags.Public _
                                   Or Reflection.BindingFlags.Instance, _
                                   Nothing, BaseInstance, list.ToArray)

            End If
        End Set
    End Property

    ''' <summary>
    ''' Indexed counterpart of the by-reference PropertyRef, with the same argument order as the
    ''' indexed PropertyValue setter.
    ''' </summary>
    Protected Overloads Property PropertyRef(ByVal propertyName As String, _
    ByVal Args() As Object) As Object
        Get
            If BaseInstance IsNot Nothing Then
                Return ClassType.InvokeMember(propertyName, Reflection.BindingFlags.GetProperty _
                                            Or Reflection.BindingFlags.IgnoreCase _
                                            Or Reflection.BindingFlags.Public _
                                            Or Reflection.BindingFlags.Instance, _
                                            Nothing, BaseInstance, Args)
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal value As Object)
            ' The argument list is built before the instance check, so a Nothing Args fails even
            ' when no instance is wrapped.
            Dim list As List(Of Object) = New List(Of Object)(Args)
            list.Add(value)
            If BaseInstance IsNot Nothing Then
                ClassType.InvokeMember(propertyName, Reflection.BindingFlags.PutRefDispProperty _
                                      Or Reflection.BindingFlags.IgnoreCase _
                                      Or Reflection.BindingFlags.Public _
                                      Or Reflection.BindingFlags.Instance, _
                                      Nothing, BaseInstance, list.ToArray)

            End If
        End Set
    End Property

#End Region 'override Methode

End Class
