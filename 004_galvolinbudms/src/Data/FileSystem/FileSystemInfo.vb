' Adapts a System.IO.FileSystemInfo, file or directory, to IFileSystemInfo by delegating every
' property to the wrapped object. Setters write through to the file system at once, and Length
' hides the difference between files and directories.
Imports System.IO

Namespace Data.FileSystem
	Friend Class FileSystemInfo
		Implements IFileSystemInfo

		Private _fi As System.IO.FileSystemInfo

		Public Sub New(fi As System.IO.FileSystemInfo)
			_fi = fi
		End Sub

		''' <summary>
		''' Each setter here and below changes the real file or directory on disk, not just a cached
		''' value.
		''' </summary>
		Public Property CreationTimeUtc As DateTime Implements IFileSystemInfo.CreationTimeUtc
			Get
				Return _fi.CreationTimeUtc
			End Get
			Set(value As DateTime)
				_fi.CreationTimeUtc = value
			End Set
		End Property

		Public Property LastAccessTimeUtc As DateTime Implements IFileSystemInfo.LastAccessTimeUtc
			Get
				Return _fi.LastAccessTimeUtc
			End Get
			Set(value As DateTime)
				_fi.LastAccessTimeUtc = value
			End Set
		End Property

		Public Property LastWriteTimeUtc As DateTime Implements IFileSystemInfo.LastWriteTimeUtc
			Get
				Return _fi.LastWriteTimeUtc
			End Get
			Set(value As DateTime)
				_fi.LastWriteTimeUtc = value
			End Set
		End Property

		Public Property Attributes As System.IO.FileAttributes Implements IFileSystemInfo.Attributes
			Get
				Return _fi.Attributes
			End Get
			Set(Value As System.IO.FileAttributes)
				_fi.Attributes = Value
			End Set
		End Property

		Public ReadOnly Property Name As String Implements IFileSystemInfo.Name
			Get
				Return _fi.Name
			End Get
		End Property

		Public ReadOnly Property FullName As String Implements IFileSystemInfo.FullName
			Get
				Return _fi.FullName
			End Get
		End Property

		''' <summary>
		''' Directories have no length, so anything that is not a FileInfo reports 0.
		''' </summary>
		Public ReadOnly Property Length As Long Implements IFileSystemInfo.Length
			Get
				Dim fi = TryCast(_fi, System.IO.FileInfo)
				If fi Is Nothing Then
					Return 0
				Else
					Return fi.Length
				End If
			End Get
		End Property
	End Class
End Namespace
