' Base for wrappers that load a type from an assembly at run time and drive it by name. The
' constructors resolve a relative assembly path against the .NET program directory and load the
' assembly. They then look up the class ignoring case and store a new instance in BaseInstance.
' Derived classes read and write that instance's public properties through the default
' PropertyValue property.
Imports System.IO
Imports System.Reflection
Imports galvolin.common.ramain

Partial Public MustInherit Class NetReflection
  Inherits MyReflectionBase

#Region "Constructor"
  ''' <summary>
  ''' Any failure while loading or creating is swallowed, leaving ClassType or BaseInstance unset,
  ''' and property reads then return Nothing.
  ''' </summary>
  Public Sub New(ByVal AssemblyName As String, ByVal ClassName As String)
    Try
      If Path.IsPathRooted(AssemblyName) = False Then
        AssemblyName = Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, AssemblyName)
      End If
      Dim loadedAssembly As Assembly = Assembly.LoadFrom(AssemblyName)
      Me.ClassType = loadedAssembly.GetType(ClassName, True, True)
      Me.BaseInstance = Activator.CreateInstance(Me.ClassType)
    Catch e As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the two-argument constructor, but when throwException is set the exception
  ''' reaches the caller.
  ''' </summary>
  Public Sub New(AssemblyName As String, ClassName As String, throwException As Boolean)
    Try
      If Path.IsPathRooted(AssemblyName) = False Then
        AssemblyName = Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, AssemblyName)

      End If
      Dim loadedAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(AssemblyName)
      Me.ClassType = loadedAssembly.GetType(ClassName, True, True)
      Me.BaseInstance = Activator.CreateInstance(Me.ClassType)
    Catch e As Exception
      If throwException Then
        Throw
      End If
    End Try
  End Sub

  Public Sub New(AssemblyName As String, ClassName As String, args As Object())
    Try
      If Path.IsPathRooted(AssemblyName) = False Then
        AssemblyName = Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, AssemblyName)
      End If
      Dim loadedAssembly As Assembly = Assembly.LoadFrom(AssemblyName)
      Me.ClassType = loadedAssembly.GetType(ClassName, True, True)
      ' args go to Activator.CreateInstance, which picks the loaded type's constructor that
      ' matches them.
      Me.BaseInstance = Activator.CreateInstance(Me.ClassType, args)
    Catch e As Exception
    End Try
  End Sub

  Public Sub New(ByVal ObjectInstance As Object)
    MyBase.New(ObjectInstance)
  End Sub
#End Region

#Region "Methods"
  Default Protected Overrides Property PropertyValue(ByVal propertyName As String) As Object
    Get
      Try
        If Me.BaseInstance IsNot Nothing Then
          ' For an unknown property name GetProperty returns Nothing and GetValue then fails, so
          ' the read throws rather than returning Nothing.
          Return Me.ClassType.GetProperty(propertyName, BindingFlags.Instance Or BindingFlags.Public).GetValue(Me.BaseInstance, Nothing)
        Else
          Return Nothing
        End If
      Catch e As Exception
        Throw e
      End Try
    End Get
    Set(ByVal value As Object)
      Try
        Dim propInfo As PropertyInfo = Nothing
        If Me.BaseInstance IsNot Nothing Then
          propInfo = Me.ClassType.GetProperty(propertyName, BindingFlags.Instance Or BindingFlags.Public)
          ' Unlike the getter, the setter skips an unknown property name silently.
          If propInfo IsNot Nothing Then
            propInfo.SetValue(Me.BaseInstance, value, Nothing)
          End If
        End If
      Catch e As Exception
        Throw e
      End Try
    End Set
  End Property


  ''' <summary>
  ''' DLL goes straight to LoadFrom, without the program-directory resolution the constructors do.
  ''' The member is found ignoring case and invoked with no target instance.
  ''' </summary>
  Public Shared Function ExecuteStaticMethod(ByVal DLL As String, ByVal Classname As String, ByVal methodname As String, ByVal args As Object()) As Object
    Try
      Dim tmpInstance As Assembly = Assembly.LoadFrom(DLL)
      Dim targetType As Type = tmpInstance.GetType(Classname, True, True)
      Return targetType.InvokeMember(methodname, BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.InvokeMethod, Nothing, Nothing, args)
    Catch e As Exception
      Throw e
    End Try
  End Function

#End Region
End Class
