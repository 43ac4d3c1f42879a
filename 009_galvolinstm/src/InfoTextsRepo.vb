' Caches the number-to-text map from an IInfoTextProvider and refreshes it on demand. Each lookup
' through the default Item property goes through Data, which asks NeedToReadData whether to
' reload. After the first load, the provider's change date is consulted at most once per minimum
' interval. The full map is reread only when that date is later than the last read. Time comes
' from an injected IDateTimeOffsetProvider, so the interval can be controlled.
Option Strict On

Imports System.Collections.Generic

Friend Class InfoTextsRepo
    Implements IInfoTextsRepo

    Private _infoTextProvider As IInfoTextProvider
    Private _minTimeBeforeDataRefreshCheck As TimeSpan
    Private _dateTimeOffsetProvider As IDateTimeOffsetProvider

    Private _data As Dictionary(Of Integer, String)


    Private _lastDataChangedDate As DateTimeOffset
    Private _lastReadDate As DateTimeOffset
    Private _dataLock As Object = New Object()

    Public Sub New(infoTextProvider As IInfoTextProvider)
        ' Defaults to a 30-second interval and the system clock.
        Me.New(infoTextProvider, TimeSpan.FromSeconds(30), New NetDateTimeOffsetProvider())
    End Sub

    Public Sub New(infoTextProvider As IInfoTextProvider, minTimeBeforeDataRefreshCheck As TimeSpan, dateTimeOffsetProvider As IDateTimeOffsetProvider)
        _infoTextProvider = infoTextProvider
        _minTimeBeforeDataRefreshCheck = minTimeBeforeDataRefreshCheck
        _dateTimeOffsetProvider = dateTimeOffsetProvider
    End Sub

    Default Public ReadOnly Property Item(infoNr As Integer) As String Implements IInfoTextsRepo.Item
        Get
            Return GetByInfoNr(infoNr)
        End Get
    End Property

    Private ReadOnly Property Data As Dictionary(Of Integer, String)
        Get

            Dim readData = NeedToReadData()

            If readData Then
                SyncLock _dataLock
                    If readData Then
                        readData = False
                        ' ReadData stamps _lastReadDate before calling the provider, so a change
                        ' recorded during the read counts as newer and triggers a later reread.
                        _data = Me.ReadData()
                    End If
                End SyncLock
            End If

            Return _data
        End Get
    End Property

    Private Function NeedToReadData() As Boolean
        If _data Is Nothing Then
            Return True
        End If

        ' The reference time is the later of the last read and the last change-date check, so
        ' either event restarts the interval. For example, with 30 seconds, a read at t=0 followed
        ' by a call at t=20 gives 20 < 30 and no check, while a call at t=40 queries the provider.
        Dim lastDate = If(_lastReadDate > _lastDataChangedDate, _lastReadDate, _lastDataChangedDate)

        If _dateTimeOffsetProvider.Now - lastDate < _minTimeBeforeDataRefreshCheck Then
            Return False
        End If

        ' Check if last data change date changed - if not skip data read
        _lastDataChangedDate = _dateTimeOffsetProvider.Now
        ' The check time is stored in _lastDataChangedDate just above, so a check that finds
        ' nothing new still postpones the next one by a full interval.
        Return _infoTextProvider.ReadDataLastChangedDate() > _lastReadDate
    End Function

    Private Function GetByInfoNr(infoNr As Integer) As String
        Dim value As String = String.Empty

        ' Unknown numbers yield an empty string rather than Nothing.
        If Data.TryGetValue(infoNr, value) Then
            Return value
        End If

        Return String.Empty
    End Function

    Private Function ReadData() As Dictionary(Of Integer, String)
        _lastReadDate = _dateTimeOffsetProvider.Now
        Return _infoTextProvider.Read()
    End Function
End Class
