' Gives operations and loads one way to report success or failure together with a message.
' OperationResult pairs a ResultState with a text. LoadResult adds the loaded value, and
' BulkLoadResult adds a per-key list of load results whose entries Pair builds. The constructors
' turn a Nothing message into an empty string, and the bulk result turns a Nothing list into an
' empty sequence, so callers can read both without null checks. CancellationToken35 carries its
' own cancel flag and can also wrap a framework CancellationToken.
Namespace Core
    ''' <summary>
    ''' State of an operation. 1 is success, 2 failure (callers cast these numbers).
    ''' </summary>
    Public Enum ResultState
        None = 0
        ''' <summary>
        ''' Ok, Good, Succeeded and Success are one value, as are WithWarnings, Warning and
        ''' GoodWithWarn. Enum.ToString may print any of the shared names, so compare values, not
        ''' names.
        ''' </summary>
        Ok = 1
        Good = 1
        Succeeded = 1
        Success = 1
        Failed = 2
        [Error] = 3
        Exception = 4
        Fatal = 5
        ProgramError = 6
        FunctionalError = 7
        Cancelled = 8
        WithWarnings = 9
        Warning = 9
        GoodWithWarn = 9
        WithInformation = 10
        ISError = 11
        LÄuft = 12
    End Enum

    ''' <summary>
    ''' The state of an operation and its message.
    ''' </summary>
    Public Class OperationResult
        Public ReadOnly Property State As ResultState
        Public ReadOnly Property Message As String

        Public Sub New(state As ResultState, message As String)
            Me.State = state
            Me.Message = If(message, "")
        End Sub

        ''' <summary>
        ''' Success, also with warnings or information.
        ''' </summary>
        Public ReadOnly Property Good As Boolean
            Get
                ' Only the values 1, 9 and 10 count as good. None (0), Failed and every other
                ' state, Cancelled included, give False.
                Return State = ResultState.Ok OrElse State = ResultState.WithWarnings OrElse State = ResultState.WithInformation
            End Get
        End Property

        Public Shared Function Success() As OperationResult
            Return New OperationResult(ResultState.Ok, "")
        End Function

        Public Shared Function Info(message As String) As OperationResult
            Return New OperationResult(ResultState.WithInformation, message)
        End Function

        Public Shared Function Failure(message As String) As OperationResult
            Return New OperationResult(ResultState.Failed, message)
        End Function

        Public Overrides Function ToString() As String
            ' An empty message prints only the state name; otherwise the form is state, colon,
            ' message. The constructor replaces Nothing with an empty string, so a missing message
            ' also takes the short form.
            Return If(Message = "", State.ToString(), $"{State}: {Message}")
        End Function
    End Class

    Public Enum FunctionResultType
        Success
        Warning
        [Error]
        Abbruch
        AllRead
        NotAllRead
        EmptyCancel
    End Enum

    ''' <summary>
    ''' Result of a load: the loaded value, or the message why it failed.
    ''' </summary>
    Public Interface ILoadResult(Of Out T)
        ReadOnly Property Good As Boolean
        ReadOnly Property Loaded As T
        ReadOnly Property Message As String
    End Interface

    Public Class LoadResult(Of T)
        Implements ILoadResult(Of T)
        Public ReadOnly Property Good As Boolean Implements ILoadResult(Of T).Good
        Public ReadOnly Property Loaded As T Implements ILoadResult(Of T).Loaded
        Public ReadOnly Property Message As String Implements ILoadResult(Of T).Message
        ''' <summary>
        ''' The constructor is Friend, so outside code builds results through the shared LoadResult
        ''' factories, which keep Good and the presence of a value in step.
        ''' </summary>
        Friend Sub New(good As Boolean, loaded As T, message As String)
            Me.Good = good
            Me.Loaded = loaded
            Me.Message = If(message, "")
        End Sub
    End Class

    Public NotInheritable Class LoadResult
        Public Shared Function Success(Of T)(loaded As T) As ILoadResult(Of T)
            Return New LoadResult(Of T)(True, loaded, "")
        End Function
        ''' <summary>
        ''' Loaded, with a message to show.
        ''' </summary>
        Public Shared Function Info(Of T)(loaded As T, message As String) As ILoadResult(Of T)
            Return New LoadResult(Of T)(True, loaded, message)
        End Function
        Public Shared Function Failure(Of T)(message As String) As ILoadResult(Of T)
            ' A failure carries Nothing as its value, which is the type's default for value types,
            ' so callers must check Good before reading Loaded.
            Return New LoadResult(Of T)(False, Nothing, message)
        End Function
    End Class

    Public Interface IPair(Of Out TKey, Out TValue)
        ReadOnly Property Key As TKey
        ReadOnly Property Value As TValue
    End Interface

    Public NotInheritable Class Pair
        ''' <summary>
        ''' The nested type is private, so callers see only IPair and make entries through Pair.Get.
        ''' </summary>
        Private Class PairImpl(Of TKey, TValue)
            Implements IPair(Of TKey, TValue)
            Public ReadOnly Property Key As TKey Implements IPair(Of TKey, TValue).Key
            Public ReadOnly Property Value As TValue Implements IPair(Of TKey, TValue).Value
            Public Sub New(key As TKey, value As TValue)
                Me.Key = key
                Me.Value = value
            End Sub
        End Class
        Public Shared Function [Get](Of TKey, TValue)(key As TKey, value As TValue) As IPair(Of TKey, TValue)
            Return New PairImpl(Of TKey, TValue)(key, value)
        End Function
    End Class

    ''' <summary>
    ''' Result of a bulk load: one load result per key, or the message why the whole failed.
    ''' </summary>
    Public Interface IBulkLoadResult(Of TKey, TValue)
        ReadOnly Property Good As Boolean
        ReadOnly Property Loaded As IEnumerable(Of IPair(Of TKey, ILoadResult(Of TValue)))
        ReadOnly Property Message As String
    End Interface

    Public Class BulkLoadResult(Of TKey, TValue)
        Implements IBulkLoadResult(Of TKey, TValue)
        Public ReadOnly Property Good As Boolean Implements IBulkLoadResult(Of TKey, TValue).Good
        Public ReadOnly Property Loaded As IEnumerable(Of IPair(Of TKey, ILoadResult(Of TValue))) Implements IBulkLoadResult(Of TKey, TValue).Loaded
        Public ReadOnly Property Message As String Implements IBulkLoadResult(Of TKey, TValue).Message
        Friend Sub New(good As Boolean, loaded As IEnumerable(Of IPair(Of TKey, ILoadResult(Of TValue))), message As String)
            Me.Good = good
            ' An absent list becomes an empty sequence, so a failed bulk load can still be
            ' enumerated.
            Me.Loaded = If(loaded, Enumerable.Empty(Of IPair(Of TKey, ILoadResult(Of TValue)))())
            Me.Message = If(message, "")
        End Sub
    End Class

    Public NotInheritable Class BulkLoadResult
        Public Shared Function Success(Of TKey, TValue)(loaded As IEnumerable(Of IPair(Of TKey, ILoadResult(Of TValue)))) As IBulkLoadResult(Of TKey, TValue)
            Return New BulkLoadResult(Of TKey, TValue)(True, loaded, "")
        End Function
        Public Shared Function Failure(Of TKey, TValue)(message As String) As IBulkLoadResult(Of TKey, TValue)
            Return New BulkLoadResult(Of TKey, TValue)(False, Nothing, message)
        End Function
    End Class
End Namespace

Namespace Global.System.Threading
    ''' <summary>
    ''' Cancellation flag handed to long runs (bulk loads, balance lists).
    ''' </summary>
    Public Class CancellationToken35
        Private _cancel As Boolean
        Private ReadOnly _token As CancellationToken
        Public Sub New(canceled As Boolean)
            _cancel = canceled
        End Sub
        ''' <summary>
        ''' A token of the framework's cancellation stands in where the callee takes this one.
        ''' </summary>
        Public Shared Widening Operator CType(token As CancellationToken) As CancellationToken35
            ' The widening conversion lets a framework token be passed where a CancellationToken35
            ' is expected, without a cast.
            Return New CancellationToken35(token)
        End Operator
        Private Sub New(token As CancellationToken)
            _token = token
        End Sub
        Public ReadOnly Property IsCancellationRequested As Boolean
            Get
                ' Reports cancellation when the own flag is set or the wrapped framework token is
                ' cancelled. A token made with the Boolean constructor holds the default framework
                ' token, which is never cancelled, so only its flag counts.
                Return _cancel OrElse _token.IsCancellationRequested
            End Get
        End Property
        Public Sub Cancel()
            ' Sets only the own flag. A wrapped framework token is not touched, so its source is
            ' not notified.
            _cancel = True
        End Sub
    End Class
End Namespace
