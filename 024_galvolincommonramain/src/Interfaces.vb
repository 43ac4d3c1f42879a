''' <summary>
''' Declares Friend contracts for appending text, deleting old backups, and getting subdirectories,
''' creation times and optionally recursive deletes of directory paths.
''' </summary>
Interface IAppender
	Sub Append(contents As String)
End Interface

Interface IOldBackupsDeleter
	Sub Delete()
End Interface

Interface IDirectoryUtil
	Function GetDirectories(path As String) As String()
	Function GetCreationTime(path As String) As Date
	Sub Delete(path As String, recursive As Boolean)
End Interface
