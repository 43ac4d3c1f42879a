' Obsolete subclass that only forwards the lock file name to galvolin.common.out.Locks.FileLock,
' so existing callers keep compiling.
#Region "Imports"

Imports galvolin.common.i18n
Imports galvolin.common

#End Region 'Imports

<System.Obsolete("Bitte die Klasse ""galvolin.common.out.Locks.FileLock"" direkt verwenden")> _
Public Class FileLock
    Inherits galvolin.common.out.Locks.FileLock

#Region "Konstruktoren und Destruktoren"

    Public Sub New(ByVal sLockFileName As String)
        MyBase.New(sLockFileName)
    End Sub

#End Region 'Konstruktoren und Destruktoren

End Class
