' Resolves assemblies that the current AppDomain fails to load. It first returns an already loaded
' assembly with the same full name, and otherwise loads it by that name. One lazily created shared
' instance owns the handler, and callers wrap the work that needs it between AddResolveHandler and
' RemoveResolveHandler.
Imports System
Imports System.Reflection
Imports System.Security.Permissions

Public NotInheritable Class AssemblyResolver

    Private Shared m_instance As AssemblyResolver
    Private Shared _lock As New Object

    Public Shared ReadOnly Property Instance As AssemblyResolver
        Get
            If (m_instance Is Nothing) Then
                SyncLock (_lock)
                    ' Checked again inside the lock, so two threads that both pass the outer check
                    ' still create only one instance.
                    If (m_instance Is Nothing) Then
                        m_instance = New AssemblyResolver
                    End If
                End SyncLock
            End If
            Return m_instance
        End Get
    End Property

    Private Sub New()
    End Sub

    Public Sub AddResolveHandler()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CustomResolve
    End Sub

    Public Sub RemoveResolveHandler()
        ' Removal finds the delegate because it is built from the same singleton instance and
        ' method that were added.
        RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CustomResolve
    End Sub

    <SecurityPermission(System.Security.Permissions.SecurityAction.Demand)>
    Private Function CustomResolve(sender As Object, args As ResolveEventArgs) As Assembly
        Dim loadedAssembly = AppDomain.CurrentDomain.GetAssemblies.Where(Function(a) a.FullName = args.Name).FirstOrDefault
        If loadedAssembly IsNot Nothing Then Return loadedAssembly
        Return Assembly.Load(args.Name)
    End Function

End Class
