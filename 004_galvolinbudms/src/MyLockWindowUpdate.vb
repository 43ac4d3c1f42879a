Imports System.Runtime.InteropServices


Public Class MyLockWindowUpdate
	Implements IDisposable

	Private Declare Function LockWindowUpdate Lib "user32.dll" (ByVal hWndLock As IntPtr) As Boolean

	''' <summary>
	''' LockWindowUpdate locks only one window at a time system-wide. The counter lets nested
	''' instances share it: only the first locks, and only the last Dispose unlocks.
	''' </summary>
	Private Shared InstanceCounter As Integer

	Public Sub New(ByVal C As Windows.Forms.Control)
		If InstanceCounter = 0 Then
			' If locking fails the counter stays 0, so the next instance tries again.
			If LockWindowUpdate(C.Handle) Then
				InstanceCounter += 1
			End If
		Else
			InstanceCounter += 1
		End If
	End Sub

	Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				InstanceCounter -= 1
				If InstanceCounter = 0 Then
					LockWindowUpdate(IntPtr.Zero)
				End If
			End If
		End If
		Me.disposedValue = True
	End Sub

#Region " IDisposable Support "
	' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

	Protected Overrides Sub Finalize()
		' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
		Dispose(True)
		MyBase.Finalize()
	End Sub

End Class
