''' <summary>
''' Appends each protocol entry as one separator-joined text line to a file the derived class
''' chooses, retrying and then falling back to a second file. Write fills in a missing time and user
''' and builds the path and line once. It then hands both to the appender.
''' </summary>
Friend MustInherit Class TextEntryWriterBase(Of T As {ProtocolEntry})
    Implements IProtocolWriter(Of T)

    Private _getCurrentRaUserNr As Func(Of Integer)
    Private _appenderCreator As Func(Of String, IAppender)
    Private _currentTimeGetter As Func(Of DateTime)
    Protected _partSeparator As String = "|"

    Friend MustOverride Function GetTargetFile(entry As T) As String
    Friend MustOverride Function GetFallbackTargetFile(entry As T) As String

    Public Sub New(getCurrentRaUserNr As Func(Of Integer), Optional appenderCreator As Func(Of String, IAppender) = Nothing, Optional currentTimeGetter As Func(Of DateTime) = Nothing)
        Me._getCurrentRaUserNr = If(getCurrentRaUserNr, Function() -1)
        ' The default appender writes through FileAppenderUtf8NoBom to the given path.
        Me._appenderCreator = If(appenderCreator, Function(file) New FileAppenderUtf8NoBom(file))
        Me._currentTimeGetter = If(currentTimeGetter, Function() DateTime.Now)
    End Sub

    Public Overridable Sub Write(entry As T) Implements IProtocolWriter(Of T).Write
        PrepareEntryForWrite(entry)
        Dim targetFile As String = GetTargetFile(entry)
        Dim appender As IAppender = _appenderCreator.Invoke(targetFile)
        Dim text As String = BuildProtocolEntryLine(entry)
        Try
            ' Retry.Do makes up to 10 attempts with 100 ms pauses and then throws
            ' AggregateException, which sends the same text to the fallback file and logs the
            ' error.
            Retry.Do(Sub() appender.Append(text))
        Catch ex As Exception
            TryWriteToFallback(entry, text)
            RAclsPublic.Instance?.TryMonitorInLogFile("TextEntryWriterBase.Write", ex.ToString())
        End Try
    End Sub

    Private Sub TryWriteToFallback(entry As T, text As String)
        Try
            ' One attempt only: any failure here, including building the fallback path, is
            ' swallowed.
            Dim fallbackTargetFile As String = GetFallbackTargetFile(entry)
            Dim fallbackAppender As IAppender = _appenderCreator.Invoke(fallbackTargetFile)
            fallbackAppender.Append(text)
        Catch ex As Exception
            ' nothing else we can do
        End Try
    End Sub

    Protected Overridable Function BuildProtocolEntryLine(entry As T) As String
        ' Produces dd.MM.yyyy HH:mm:ss|user|access|comment, e.g. user 7 reading with comment "x"
        ' gives "…|7|gelesen|x"; Nothing fields become empty.
        Return BuildGeneralProtocolEntryPart(entry) & _partSeparator & entry.AccessType & _partSeparator & entry.Comment
    End Function

    Protected Function BuildGeneralProtocolEntryPart(entry As T) As String
        Dim date1 As String = entry.DateTime.ToString("dd.MM.yyyy HH:mm:ss")
        Dim usernr As String = entry.UserNr.ToString()
        Return String.Join(_partSeparator, date1, usernr)
    End Function

    Private Sub PrepareEntryForWrite(entry As T)
        If entry.DateTime = DateTime.MinValue Then entry.DateTime = _currentTimeGetter()
        If entry.UserNr = 0 Then entry.UserNr = _getCurrentRaUserNr()
    End Sub
End Class
