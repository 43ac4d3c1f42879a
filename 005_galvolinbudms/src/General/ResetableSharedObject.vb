' Generic holder whose value can be set back to a fresh New T. Every instance is recorded in one
' registry so that all of them can be reset together.
Namespace General

    Friend Class ResetableShared
        ''' <summary>
        ''' Instances are added and never removed, so every holder stays alive for the process
        ''' lifetime.
        ''' </summary>
        Public Shared SharedObjectsCollection As New LinkedList(Of ISharedObject)
    End Class

    Public Class ResetableSharedObject(Of T As New) : Implements ISharedObject
        Public SyncObject As New Object

        Private _Value As T
        Public Property Value As T
            Get
                SyncLock SyncObject
                    Return _Value
                End SyncLock
            End Get
            Set(value As T)
                SyncLock SyncObject
                    _Value = value
                End SyncLock
            End Set
        End Property

        Public Sub New()
            Reset()
            SyncLock DirectCast(ResetableShared.SharedObjectsCollection, ICollection).SyncRoot
                ResetableShared.SharedObjectsCollection.AddLast(Me)
            End SyncLock
        End Sub

        Public Sub Reset() Implements ISharedObject.Reset
            SyncLock SyncObject
                ' The setter takes the same lock again. Monitor locks are reentrant, so this
                ' doesn't deadlock.
                Value = New T
            End SyncLock
        End Sub

        Public Shared Sub ResetAllSharedObjects()
            ' Although it is declared on the generic class, it resets holders of every T, under
            ' the registry lock.
            SyncLock DirectCast(ResetableShared.SharedObjectsCollection, ICollection).SyncRoot
                For Each obj As ISharedObject In ResetableShared.SharedObjectsCollection
                    obj.Reset()
                Next
            End SyncLock
        End Sub

    End Class
End Namespace
