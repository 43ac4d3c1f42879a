' Defines the event-argument classes that carry progress, status text and error details, each
' property guarded by its own lock object so a single read or write cannot interleave with another
' thread's access to that field. ProgressEventArgs derives from CancelEventArgs, so a handler can
' set Cancel to request that the work stop. ErrorEventArgs extends InfoEventArgs, inheriting its
' text and document fields and adding an error code and an exception.
Imports galvolin.bu.dms.Data

''' <summary>
''' Klasse mit allen EventArgs Implementierungen
''' </summary>

Public Class ProgressEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    ''' <summary>
    ''' Only forwards to the base constructor, so Cancel starts as False and every progress value
    ''' starts at 0.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Each property has its own lock, so setting one property never waits on another. Because each
    ''' lock covers only one field, a reader can see a new ProgressCurrent alongside an old
    ''' ProgressMax when a group of values is being changed.
    ''' </summary>
    Private _ProgressMinLock As New Object
    ''' <summary>
    ''' No ordering between minimum, current and maximum is enforced; values are stored exactly as
    ''' given, including negatives.
    ''' </summary>
    Private _ProgressMin As Integer = 0
    Public Property ProgressMin() As Integer
        Get
            SyncLock Me._ProgressMinLock
                Return Me._ProgressMin
            End SyncLock
        End Get
        Set(ByVal value As Integer)
            SyncLock Me._ProgressMinLock
                Me._ProgressMin = value
            End SyncLock
        End Set
    End Property

    Private _ProgressMaxLock As New Object
    Private _ProgressMax As Integer = 0
    Public Property ProgressMax() As Integer
        Get
            SyncLock Me._ProgressMaxLock
                Return Me._ProgressMax
            End SyncLock
        End Get
        Set(ByVal value As Integer)
            SyncLock Me._ProgressMaxLock
                Me._ProgressMax = value
            End SyncLock
        End Set
    End Property

    Private _ProgressCurrentLock As New Object
    Private _ProgressCurrent As Integer = 0
    Public Property ProgressCurrent() As Integer
        Get
            SyncLock Me._ProgressCurrentLock
                Return Me._ProgressCurrent
            End SyncLock
        End Get
        Set(ByVal value As Integer)
            SyncLock Me._ProgressCurrentLock
                Me._ProgressCurrent = value
            End SyncLock
        End Set
    End Property

    Private _InfoTextLock As New Object
    ''' <summary>
    ''' Starts as String.Empty, so the getter returns Nothing only if a caller explicitly assigns
    ''' Nothing.
    ''' </summary>
    Private _InfoText As String = String.Empty
    Public Property InfoText() As String
        Get
            SyncLock Me._InfoTextLock
                Return Me._InfoText
            End SyncLock
        End Get
        Set(ByVal value As String)
            SyncLock Me._InfoTextLock
                Me._InfoText = value
            End SyncLock
        End Set
    End Property

    Private _DMSDocumentFieldsLock As New Object
    ''' <summary>
    ''' Starts as Nothing, so handlers must check it before use. The lock guards only swapping the
    ''' reference; the object it points to is returned as is and is shared with whoever set it.
    ''' </summary>
    Private _DMSDocumentFields As DMSDocumentFields = Nothing
    Public Property DMSDocumentFields() As DMSDocumentFields
        Get
            SyncLock Me._DMSDocumentFieldsLock
                Return Me._DMSDocumentFields
            End SyncLock
        End Get
        Set(ByVal value As DMSDocumentFields)
            SyncLock Me._DMSDocumentFieldsLock
                Me._DMSDocumentFields = value
            End SyncLock
        End Set
    End Property

End Class

''' <summary>
''' Plain EventArgs with no Cancel flag, for notifications the receiver cannot veto.
''' </summary>
Public Class InfoEventArgs
    Inherits System.EventArgs

    Private _InfoTextLock As New Object
    Private _InfoText As String = String.Empty
    Public Property InfoText() As String
        Get
            SyncLock Me._InfoTextLock
                Return Me._InfoText
            End SyncLock
        End Get
        Set(ByVal value As String)
            SyncLock Me._InfoTextLock
                Me._InfoText = value
            End SyncLock
        End Set
    End Property

    Private _DMSDocumentFieldsLock As New Object
    Private _DMSDocumentFields As DMSDocumentFields = Nothing
    Public Property DMSDocumentFields() As DMSDocumentFields
        Get
            SyncLock Me._DMSDocumentFieldsLock
                Return Me._DMSDocumentFields
            End SyncLock
        End Get
        Set(ByVal value As DMSDocumentFields)
            SyncLock Me._DMSDocumentFieldsLock
                Me._DMSDocumentFields = value
            End SyncLock
        End Set
    End Property
End Class

''' <summary>
''' Inherits InfoText and DMSDocumentFields, so an error event can carry the same message and
''' document context as an info event.
''' </summary>
Public Class ErrorEventArgs
    Inherits InfoEventArgs

    Private _ErrorCodeLock As New Object
    ''' <summary>
    ''' Defaults to 0 when no code is assigned.
    ''' </summary>
    Private _ErrorCode As Integer
    Public Property ErrorCode() As Integer
        Get
            SyncLock Me._ErrorCodeLock
                Return Me._ErrorCode
            End SyncLock
        End Get
        Set(ByVal value As Integer)
            SyncLock Me._ErrorCodeLock
                Me._ErrorCode = value
            End SyncLock
        End Set
    End Property

    Private _ExceptionLock As New Object
    ''' <summary>
    ''' Stays Nothing when an error is reported without an underlying exception.
    ''' </summary>
    Private _Exception As System.Exception = Nothing
    Public Property Exception() As System.Exception
        Get
            SyncLock Me._ExceptionLock
                Return Me._Exception
            End SyncLock
        End Get
        Set(ByVal value As System.Exception)
            SyncLock Me._ExceptionLock
                Me._Exception = value
            End SyncLock
        End Set
    End Property
End Class
