' Watches one registry value, keeping a cached copy and forwarding change notifications to the
' base monitor only when the value appears, disappears or differs from the cache.
Imports Microsoft.Win32
Namespace General.RegistryUtils
    Public Class RegistryKeyMonitor
        Inherits RegistryMonitor

        Private _Name As String
        Private _Key As String
        Private _Value As Object = Nothing
        Private _Exists As Boolean
        Private _ValueLock As New Object
        Private Shared _dummy As New Object

        Public Sub New(name As String, key As String)
            MyBase.New(name)
            _Name = name
            _Key = key
            ' Passing the shared sentinel as default marks a missing value name: _Exists is false
            ' only when GetValue returns that very object.
            _Value = Registry.GetValue(_Name, _Key, _dummy)
            _Exists = (_Value IsNot _dummy)
        End Sub

        Protected Overrides Sub OnRegChanged()
            Dim reg = Registry.GetValue(_Name, _Key, Nothing)

            If _Exists Then
                If reg Is Nothing Then
                    _Exists = False
                    MyBase.OnRegChanged()
                Else
                    Dim changed As Boolean = False
                    SyncLock _ValueLock
                        ' Equals compares boxed numbers and strings by content (stored 5, read 5:
                        ' no event), but arrays such as binary data by reference.
                        If Not Object.Equals(_Value, reg) Then
                            _Value = reg
                            changed = True
                        End If
                    End SyncLock
                    If changed Then MyBase.OnRegChanged()
                End If
            Else
                If Not reg Is Nothing Then
                    _Exists = True
                    _Value = reg
                    MyBase.OnRegChanged()
                End If
            End If
        End Sub

        Public Property Value() As Object
            Get
                SyncLock _ValueLock
                    Return _Value
                End SyncLock
            End Get
            Set(ByVal value As Object)
                ' Writes straight to the registry; the cached _Value follows only when
                ' OnRegChanged next reads it.
                Registry.SetValue(_Name, _Key, value)
            End Set
        End Property
    End Class
End Namespace
