' Keeps a process-wide, lock-guarded dictionary of blacklisted documents keyed by Akte and
' document ID, and rewrites it as an XML file under the data path after each change. The shared
' constructor builds the path, creates the folder, deletes any existing file and starts with an
' empty dictionary, so nothing is reloaded from earlier runs. Adding an entry that already exists
' merges its reason flags instead of replacing it, and removing returns the former entry. getACopy
' and getItem hand out copies of stored items. All instances share the same state, and only one
' shared instance clears it on Dispose.
Imports System.IO
Imports galvolin.common.ramain

Namespace DMSBlacklist
	Public Class CDMSBlackList
		Implements IDisposable

		Protected Const C_FILE_SUBDIR As String = "ar"
		Protected Const C_DEFAULT_BLACKLIST_FILENAME As String = "dmsblklst.dat"
		Protected Shared _dicItemsLock As New Object
		Protected Shared _dicItems As SerializableDictionary(Of String, CDMSBlackListItem)
		Protected Shared _sFile As String
		Shared Sub New()

			SyncLock _dicItemsLock
				_tracer = New clsTraceNet("CDMSBlackList")
				' First use of the type reads the data path from RARuntime; an exception here
				' fails the type initializer and leaves the type unusable for the whole process.
				_sFile = RARuntime.Instance.RAPlatz.sDatPath.CombinePath(C_FILE_SUBDIR)
				If Not Directory.Exists(_sFile) Then
					Directory.CreateDirectory(_sFile)
				End If
				_sFile = _sFile.CombinePath(C_DEFAULT_BLACKLIST_FILENAME)

				_tracer.logInfo("BlackList file location: {0}", _sFile)

				_tracer.logInfo("Task 10758: BlackList should not be used anymore...deleting file: {0}", _sFile)
				If File.Exists(_sFile) Then
					Try
						' A failed delete is only logged; the dictionary still starts empty, and
						' the next save overwrites the file.
						File.Delete(_sFile)
					Catch ex As Exception
						_tracer.logErr(ex)
					End Try
				End If

				_dicItems = New SerializableDictionary(Of String, CDMSBlackListItem)

			End SyncLock
		End Sub

		''' <summary>
		''' Merges or stores the item, then rewrites the file; the result is the stored entry, not
		''' the caller's object.
		''' </summary>
		Public Function add(item As CDMSBlackListItem) As CDMSBlackListItem
			Dim result = addIntern(item)
			saveNow()
			Return result
		End Function

		''' <summary>
		''' Holds the shared lock across merge and save, so no other change can slip in between;
		''' Monitor locks are re-entrant, so the nested SyncLock in addIntern and saveNow does not
		''' deadlock.
		''' </summary>
		Public Function add(lDocID As Long, sAkte As String, eReasons As CDMSBlackListItem.TReasonsEnum) As CDMSBlackListItem
			_tracer.funcIn()
			Dim item As CDMSBlackListItem = New CDMSBlackListItem(lDocID, sAkte, eReasons)
			Dim result As CDMSBlackListItem = item
			SyncLock _dicItemsLock
				Dim r As CDMSBlackListItem
				r = addIntern(item)
				result = r
				item = Nothing
				saveNow()
			End SyncLock
			_tracer.funcOut()
			Return result
		End Function


		Public Function remove(lDocID As Long, sAkte As String) As CDMSBlackListItem
			_tracer.funcIn()
			' This item exists only to compute the key, e.g. Akte "A1" with DocID 5 gives
			' "Akte(A1),ID(5)".
			Dim item As CDMSBlackListItem = New CDMSBlackListItem(lDocID, sAkte, CDMSBlackListItem.TReasonsEnum.None)
			Dim result As CDMSBlackListItem = Nothing
			SyncLock _dicItemsLock
				If _dicItems.ContainsKey(item.TheKey) Then
					result = _dicItems.Item(item.TheKey)
					_dicItems.Remove(item.TheKey)
					' The file is rewritten only when an entry was actually removed.
					saveNow()
					_tracer.logInfo("Akte: {0}, DocID: {1} has been removed from the blacklist! Former Reasons: {2}", sAkte, lDocID, result.TheReasons)
				Else
					_tracer.logInfo("Akte: {0}, DocID: {1} was not black-listed!", sAkte, lDocID)
				End If
			End SyncLock
			_tracer.funcOut()
			Return result
		End Function

		''' <summary>
		''' Each item is copied inside the lock, so the returned list is unaffected by later changes
		''' to the dictionary.
		''' </summary>
		Public Function getACopy() As List(Of CDMSBlackListItem)
			Dim res As New List(Of CDMSBlackListItem)
			SyncLock _dicItemsLock
				For Each d As KeyValuePair(Of String, CDMSBlackListItem) In _dicItems
					Dim it As New CDMSBlackListItem(d.Value)
					res.Add(it)
				Next
			End SyncLock
			Return res
		End Function

		Public Function getItem(lDocID As Long, sAkte As String) As CDMSBlackListItem
			Dim item As CDMSBlackListItem = New CDMSBlackListItem(lDocID, sAkte, CDMSBlackListItem.TReasonsEnum.None)
			Dim result As CDMSBlackListItem = Nothing
			SyncLock _dicItemsLock
				If _dicItems.ContainsKey(item.TheKey) Then
					' A copy is returned, so changing its reasons does not alter the blacklist;
					' Nothing means the document is not listed.
					result = New CDMSBlackListItem(_dicItems.Item(item.TheKey))
					_tracer.logInfo("Akte: {0}, DocID: {1} is currently black-listed! Reasons: {2}", sAkte, lDocID, result.TheReasons)
				End If
			End SyncLock
			Return result
		End Function
#Region "IDisposable Support"
		Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

		''' <summary>
		''' Every instance shares the static dictionary, so only this shared instance saves and
		''' drops it on Dispose; disposing any other instance just marks it disposed.
		''' </summary>
		Protected Shared _disposeNowObj As New CDMSBlackList
		' IDisposable
		Protected Overridable Sub Dispose(disposing As Boolean)
			If Not Me.disposedValue Then
				If disposing Then
					If Me Is _disposeNowObj Then
						saveNow()
						' After this the shared dictionary is gone for all instances, so no
						' further calls may follow.
						_dicItems.Clear()
						_dicItems = Nothing
					End If
				End If
			End If
			Me.disposedValue = True
		End Sub

		' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
		Public Sub Dispose() Implements IDisposable.Dispose
			' Ändern Sie diesen Code nicht. Fügen Sie den Bereinigungscode oben in Dispose(disposing As Boolean) ein.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region

#Region "tracing"
		Private Shared _tracer As clsTraceNet
#End Region

#Region "intern stuff"
		Protected Function addIntern(item As CDMSBlackListItem) As CDMSBlackListItem
			_tracer.funcIn()
			Dim result As CDMSBlackListItem = item
			SyncLock _dicItemsLock
				' An existing entry keeps its object and gains the new flags, e.g. CannotCreatePDF
				' (1) Or CannotCreateLXB (2) leaves 3; its exception string is not touched.
				If _dicItems.ContainsKey(item.TheKey) Then
					Dim it As CDMSBlackListItem
					it = _dicItems.Item(item.TheKey)
					_tracer.logInfo("Akte: {0}, DocID: {1} is already black-listed! Reasons before: {2}", item.TheAkte, item.TheDocID, it.TheReasons)
					it.TheReasons = (it.TheReasons Or item.TheReasons)
					_tracer.logInfo("Akte: {0}, DocID: {1} is already black-listed! Reasons after: {2}", item.TheAkte, item.TheDocID, it.TheReasons)
					result = it
					it = Nothing
				Else
					' A copy is stored, so later changes to the caller's item do not reach the
					' dictionary.
					result = New CDMSBlackListItem(item)
					_dicItems.Add(result.TheKey, result)
					_tracer.logInfo("Akte: {0}, DocID: {1} is now black-listed! Reasons: {2}", item.TheAkte, item.TheDocID, item.TheReasons)
				End If
			End SyncLock
			_tracer.funcOut()
			Return result
		End Function

		''' <summary>
		''' Serialization errors are logged and swallowed, so callers are not told when the file is
		''' stale; the lock keeps the dictionary from changing mid-write.
		''' </summary>
		Protected Shared Sub saveNow()
			_tracer.funcIn()
			SyncLock _dicItemsLock
				Try
					XMLFileSerialization.SerializeType(_dicItems, _sFile)
				Catch ex As Exception
					_tracer.logErr(ex)
				End Try
			End SyncLock
			_tracer.funcOut()
		End Sub
#End Region
	End Class


	''' <summary>
	''' One blacklist entry; its key is derived from DocID and Akte and is not written to the XML.
	''' </summary>
	Public Class CDMSBlackListItem
		<Flags>
		Public Enum TReasonsEnum As UInt64
			None = 0

			CannotCreatePDF = 1
			CannotCreateLXB = 2

			Fatal = &HFFFF
		End Enum
		Private _TheDocID As Long
		Private _TheAkte As String
		Private _TheReasons As TReasonsEnum
		Private _TheExceptionString As String

		Public Sub New()
			TheDocID = 0
			TheAkte = String.Empty
			TheReasons = TReasonsEnum.None
		End Sub

		Public Sub New(lID As Long, sAkte As String, eReasons As TReasonsEnum)
			TheDocID = lID
			TheAkte = sAkte
			TheReasons = eReasons
		End Sub

		Public Sub New(item As CDMSBlackListItem)
			copy(item)
		End Sub


		Public Property TheDocID As Long
			Get
				Return _TheDocID
			End Get
			Set(value As Long)
				_TheDocID = value
			End Set
		End Property


		Public Property TheAkte As String
			Get
				Return _TheAkte
			End Get
			Set(value As String)
				_TheAkte = value
			End Set
		End Property

		''' <summary>
		''' The enum is left out of the XML and is written through TheReasons4Serializing as a plain
		''' UInt64 instead.
		''' </summary>
		<Xml.Serialization.XmlIgnore>
		Public Property TheReasons As TReasonsEnum
			Get
				Return _TheReasons
			End Get
			Set(value As TReasonsEnum)
				_TheReasons = value
			End Set
		End Property

		Public Property TheExceptionString As String
			Get
				Return _TheExceptionString
			End Get
			Set(value As String)
				_TheExceptionString = value
			End Set
		End Property
		<Xml.Serialization.XmlIgnore>
		Public ReadOnly Property TheKey As String
			Get
				Return createKey(TheDocID, TheAkte)
			End Get
		End Property

		Public Property TheReasons4Serializing As UInt64
			Get
				Return CType(TheReasons, UInt64)
			End Get
			Set(value As UInt64)
				TheReasons = CType(value, TReasonsEnum)
			End Set
		End Property


		''' <summary>
		''' Strings are immutable, so this member-wise copy fully detaches the new item from the
		''' source.
		''' </summary>
		Protected Sub copy(item As CDMSBlackListItem)
			TheDocID = item.TheDocID
			TheAkte = item.TheAkte
			TheReasons = item.TheReasons
			TheExceptionString = item.TheExceptionString
		End Sub

		''' <summary>
		''' Null and empty Akte both map to "xxx", so DocID 7 with either gives "Akte(xxx),ID(7)"
		''' and both share one entry.
		''' </summary>
		Protected Shared Function createKey(lDocID As Long, sAkte As String) As String
			If String.IsNullOrEmpty(sAkte) Then
				sAkte = "xxx"
			End If
			Return String.Format("Akte({0}),ID({1})", sAkte, lDocID)
		End Function
	End Class

End Namespace
