Imports System.Reflection 
Imports galvolin.common.ramain

''' <summary>
''' Laden und ansprechen einer DLL  mit Hilfe von Reflection
''' </summary>
Public MustInherit Class NetReflection
	Inherits MyReflectionBase

	''' <param name="AssemblyName">Den kompletten Pfad oder nur den Namen der BasisDLL (ohne .DLL)</param>
	''' <param name="ClassName">Den Klassennamen des gesuchten Objekts.
	''' Bei Unterverzeichnissen den kompletten Namespace mitliefern (Namespaces getrennt über Punkt)</param>
	Public Sub New(ByVal AssemblyName As String, ByVal ClassName As String)
		' Relative names are tried in the application base directory first, then in
		' sNETProgramDir. If neither holds the file, the name is passed on unchanged.
		MyBase.New()

		Try
			If Not IsPathAbsolute(AssemblyName) Then
				For Each sDir As String In {AppDomain.CurrentDomain.BaseDirectory, RARuntime.Instance.RAPlatz.sNETProgramDir}
					Dim tmpName As String = IO.Path.Combine(sDir, AssemblyName)
					If IO.File.Exists(tmpName) Then
						AssemblyName = tmpName
						Exit For
					End If
				Next

			End If

			' Any failure while loading or creating the instance is shown in a message box and
			' swallowed, so the constructor returns with BaseInstance not assigned here.
			Dim MyAssembly As Assembly = [Assembly].LoadFrom(AssemblyName)
			' The type lookup ignores case and throws when the type is missing.
			Me.ClassType = MyAssembly.GetType(ClassName, True, True)
			If Me.ClassType IsNot Nothing Then
				' This needs a public parameterless constructor on the loaded class.
				Me.BaseInstance = System.Activator.CreateInstance(Me.ClassType)
			Else
				Dim Nix As New ArgumentNullException(AssemblyName & "." & ClassName & " ist nicht vorhanden.")
				Call Tools.ErrorMessage(Nix, True)
				Throw Nix
			End If
		Catch ex As Exception
			Call Tools.ErrorMessageWithMessagebox(ex)
		End Try
	End Sub

	''' <param name="AssemblyName">Den kompletten Pfad oder nur den Namen der BasisDLL (ohne .DLL)</param>
	''' <param name="ClassName">Den Klassennamen des gesuchten Objekts.
	''' Bei Unterverzeichnissen den kompletten Namespace mitliefern (Namespaces getrennt über Punkt)</param>
	''' <param name="args">Alle Parameters</param>
	Public Sub New(ByVal AssemblyName As String, ByVal ClassName As String, ByVal args() As Object)
		MyBase.New()

		Try
			' Unlike the other constructor, a relative name is combined only with
			' sNETProgramDir, without checking the application base directory.
			If IsPathAbsolute(AssemblyName) = False Then AssemblyName = IO.Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, AssemblyName)
			Dim MyAssembly As Assembly = [Assembly].LoadFrom(AssemblyName)
			Me.ClassType = MyAssembly.GetType(ClassName, True, True)
			If Me.ClassType IsNot Nothing Then
				' CreateInstance picks the constructor whose parameter types match the runtime
				' types of args.
				Me.BaseInstance = System.Activator.CreateInstance(Me.ClassType, args)
			Else
				Dim Nix As New ArgumentNullException(AssemblyName & "." & ClassName & " ist nicht vorhanden.")
				Call Tools.ErrorMessage(Nix, True)
				Throw Nix
			End If
		Catch ex As Exception
			Call Tools.ErrorMessageWithMessagebox(ex)
		End Try
	End Sub

	Public Sub New(ByVal ObjectInstance As Object)
		MyBase.New(ObjectInstance)
	End Sub

	''' <summary>
	''' Das Ansprechen von Eigenschaften erfolgt über den String, der den Namen der Eigenschaft bezeichnet.
	''' </summary>
	''' <param name="propertyName"></param>
	Protected Default Overrides Property PropertyValue(ByVal propertyName As String) As Object
		Get
			If Me.BaseInstance IsNot Nothing Then
				' An unknown property name makes GetProperty return Nothing, so reading throws
				' here, while the setter ignores the name.
				Return Me.ClassType.GetProperty(propertyName, BindingFlags.Instance Or BindingFlags.Public).GetValue(Me.BaseInstance, Nothing)
			Else
				Return Nothing
			End If

		End Get
		Set(ByVal value As Object)
			Dim p As PropertyInfo = Nothing

			If Me.BaseInstance IsNot Nothing Then
				p = Me.ClassType.GetProperty(propertyName, BindingFlags.Instance Or BindingFlags.Public)
				If p IsNot Nothing Then
					p.SetValue(Me.BaseInstance, value, Nothing)
				End If
			End If
		End Set
	End Property

	''' <summary>
	''' Das Ansprechen von Feldern erfolgt über den String, der den Namen des Feldes bezeichnet.
	''' </summary>
	''' <param name="FieldName"></param>
	Protected Property FieldValue(ByVal FieldName As String) As Object
		Get
			' This getter does not check BaseInstance, and an unknown field name throws.
			Return Me.ClassType.GetField(FieldName, BindingFlags.Instance Or BindingFlags.Public).GetValue(Me.BaseInstance)
		End Get
		Set(ByVal value As Object)
			Dim p As FieldInfo = Nothing

			If Me.BaseInstance IsNot Nothing Then
				p = Me.ClassType.GetField(FieldName, BindingFlags.Instance Or BindingFlags.Public)
				If p IsNot Nothing Then
					p.SetValue(Me.BaseInstance, value)
				End If
			End If
		End Set
	End Property


	''' <summary>
	''' Ruft eine static Methode auf eine bestimmte DLL
	''' </summary>
	''' <param name="DLL">Die komplette DLL mit Pfad</param>
	''' <param name="Classname">Der Name der Klasse (Namespaces mit Punkt getrennt)</param>
	''' <param name="methodname">Der Methodenname</param>
	''' <param name="args">Die Parameter der Methode</param>
	''' <returns>Das Ergebniss</returns>
	Public Shared Function ExecuteStaticMethod(ByVal DLL As String, ByVal Classname As String, ByVal methodname As String, ByVal args() As Object) As Object
		' The DLL path is used as given, with no directory probing, and exceptions reach the
		' caller. The target is Nothing, so only static methods can be invoked. The method
		' name is matched ignoring case.
		Dim MyAssembly As Assembly = [Assembly].LoadFrom(DLL)
		Dim MyType As Type = MyAssembly.GetType(Classname, True, True)

		Return MyType.InvokeMember(methodname, System.Reflection.BindingFlags.InvokeMethod _
																					 Or BindingFlags.Public _
																					 Or BindingFlags.Instance _
																					 Or BindingFlags.Static _
																					 Or BindingFlags.IgnoreCase, Nothing, Nothing, args)
	End Function
End Class
