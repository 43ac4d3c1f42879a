Imports System.IO
Imports System.Reflection

''' <summary>
''' Das Singleton sorgt dafür, dass die verknüpften benötigten Assemblies im Zielrechner ausgelöst werden
''' </summary>
Public Class AssemblyResolver
    ''' <summary>
    ''' Created on first access through Instance and then reused for the rest of the process.
    ''' </summary>
    Private Shared _instance As AssemblyResolver = Nothing

    Public Shared ReadOnly Property Instance() As AssemblyResolver
        Get
            If _instance Is Nothing Then
                _instance = New AssemblyResolver()
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Die Methode sorgt dafür, dass zunächst versucht wird, das gesuchte Assembly aus aktuellen Verzeichnis zu laden.
    ''' Der Standardmechanismus liefert nämlich dann nicht mehr, wenn die Nutzung in ein VB6-Projekt verlagert wird.
    ''' </summary>
    ''' <param name="sender">Wer löst den Prozess aus</param>
    ''' <param name="args">Informationen, die als Eingangsparameter übergeben werden</param>
    ''' <returns>Die geladene Assembly</returns>
    Private Function OnResolveAssemblyHandler(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
        Dim currentAsm As Assembly = Assembly.GetExecutingAssembly()
        Dim resolvingAsm As String = args.Name

        ' Requests for System.XmlSerializers are left to the default probing: returning Nothing
        ' lets the runtime go on without a pregenerated serializer assembly.
        If resolvingAsm.Split(","c)(0) <> "System.XmlSerializers" Then

            ' Build the path of the assembly from where it has to be loaded.
            Dim assemblyPath As String = Path.GetDirectoryName(currentAsm.Location) + "\" + (resolvingAsm.Split(","c))(0) + ".dll"
            ' If the DLL is not next to this assembly, the DLLS folder two levels up is searched
            ' recursively and the first match wins.
            If Not File.Exists(assemblyPath) AndAlso Directory.Exists(Path.GetDirectoryName(currentAsm.Location) + "\..\..\DLLS\") Then
                Dim lookUpDirectory = Path.GetDirectoryName(currentAsm.Location) + "\..\..\DLLS\"
                Dim directory = New DirectoryInfo(lookUpDirectory)
                Dim searchFile = (resolvingAsm.Split(","c))(0) & ".dll"

                Dim filesFound As FileInfo() = directory.GetFiles(searchFile, SearchOption.AllDirectories)
                If filesFound.Length > 0 Then
                    assemblyPath = filesFound(0).FullName
                End If
            End If

            ' If neither place has the file, LoadFrom gets the path next to this assembly and
            ' throws from inside the resolve event.
            Dim loadedAssembly As Assembly = Assembly.LoadFrom(assemblyPath)
            Return loadedAssembly

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Dieser Event-Handler justiert den Standardprozess für das Laden von Assemblies
    ''' </summary>
    Public Sub AddResolveHandler()
        ' Each call adds one more registration, so every Add must be paired with one
        ' RemoveResolveHandler.
        TryCast(GetType(AppDomain).GetEvent("AssemblyResolve", BindingFlags.Public Or BindingFlags.Instance), System.Reflection.EventInfo).AddEventHandler(AppDomain.CurrentDomain, New ResolveEventHandler(AddressOf OnResolveAssemblyHandler))
    End Sub

    ''' <summary>
    ''' Löst den Event-Handler wieder auf
    ''' </summary>
    Public Sub RemoveResolveHandler()
        ' A new delegate for the same method and instance compares equal, so this removes one
        ' earlier registration.
        TryCast(GetType(AppDomain).GetEvent("AssemblyResolve", BindingFlags.Public Or BindingFlags.Instance), System.Reflection.EventInfo).RemoveEventHandler(AppDomain.CurrentDomain, New ResolveEventHandler(AddressOf OnResolveAssemblyHandler))
    End Sub

End Class
