' Tracks a value together with the baseline it was initialized with, so callers can tell whether
' it has been edited. The Value setter stores a new value and raises Changed only when the
' overridable Equals finds it different. DataChanged compares Value against OriginalValue using
' the same Equals. Initialize and Copy set both fields directly without raising Changed, so
' setting a baseline is silent while later edits notify. ChangingDataOfEnumerable replaces the
' comparison with one that ignores order.
Namespace Data
    Class ChangingData(Of T)

        Event Changed As EventHandler


        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub New()

        End Sub
        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub New(ByVal value As T)
            Me.Initialize(value)
        End Sub
        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub New(ByVal value As ChangingData(Of T))
            Me.Copy(value)
        End Sub

        ''' <summary>
        ''' Recomputed on each read, so setting Value back to the original makes this False again
        ''' without any reset call.
        ''' </summary>
        Public ReadOnly Property DataChanged() As Boolean
            <System.Diagnostics.DebuggerStepThrough()> _
            Get
                Return Not Me.Equals(Me._Value, Me._OriginalValue)
            End Get
        End Property

        Private _OriginalValue As T
        Public Property OriginalValue() As T
            <System.Diagnostics.DebuggerStepThrough()> _
            Get
                Return Me._OriginalValue
            End Get
            <System.Diagnostics.DebuggerStepThrough()> _
            Private Set(ByVal value As T)
                Me._OriginalValue = value
            End Set
        End Property

        Private _Value As T
        Public Property Value() As T
            <System.Diagnostics.DebuggerStepThrough()> _
            Get
                Return Me._Value
            End Get
            <System.Diagnostics.DebuggerStepThrough()> _
            Set(ByVal value As T)
                ' Assigning an equal value is ignored, so Changed fires only on a real difference;
                ' with the enumerable subclass, assigning the same items in another order fires
                ' nothing.
                If (Not Me.Equals(Me._Value, value)) Then
                    Me._Value = value
                    RaiseEvent Changed(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Resets both fields to Nothing, which is the default for value types, so DataChanged is
        ''' False afterwards and no Changed event is raised.
        ''' </summary>
        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub Initialize()
            Me._Value = Nothing
            Me.OriginalValue = Nothing
        End Sub

        ''' <summary>
        ''' Takes over both the current and the original value, so the source's DataChanged state
        ''' carries over; defaultValue must not be Nothing.
        ''' </summary>
        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub Copy(ByVal defaultValue As ChangingData(Of T))
            Me._Value = defaultValue.Value
            Me.OriginalValue = defaultValue.OriginalValue
        End Sub

        ''' <summary>
        ''' Uses only the source's current Value as the new baseline, so the result starts with
        ''' DataChanged False even if the source had been edited.
        ''' </summary>
        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub Initialize(ByVal defaultValue As ChangingData(Of T))
            Me.Initialize(defaultValue.Value)
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub Initialize(ByVal defaultValue As T)
            Me._Value = defaultValue
            Me.OriginalValue = defaultValue
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> _
        Public Overloads Function Equals(ByVal value As T) As Boolean
            Return Me.Equals(Me._Value, value)
        End Function

        ''' <summary>
        ''' Two Nothing values are equal, Nothing and a non-Nothing value differ, and otherwise
        ''' v1.Equals(v2) decides.
        ''' </summary>
        <System.Diagnostics.DebuggerStepThrough()> _
        Protected Overridable Overloads Function Equals(ByVal v1 As T, ByVal v2 As T) As Boolean
            Dim result As Boolean = False

            If (v1 Is Nothing) Then
                If (v2 Is Nothing) Then
                    result = True
                End If
            ElseIf (v2 IsNot Nothing) Then
                result = v1.Equals(v2)
            End If

            Return result
        End Function
    End Class

    Class ChangingDataOfEnumerable(Of T)
        Inherits ChangingData(Of IEnumerable(Of T))

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Return MyBase.Equals(obj)
        End Function

        ''' <summary>
        ''' Sorts both sequences by the default ordering of T and compares them element by element,
        ''' so order is ignored but counts are not: {2,1} equals {1,2}, while {1,1,2} differs from
        ''' {1,2,2}.
        ''' </summary>
        Protected Overrides Overloads Function Equals(ByVal v1 As IEnumerable(Of T), ByVal v2 As IEnumerable(Of T)) As Boolean
            Dim result As Boolean = False
            If v1 Is Nothing Then
                If v2 Is Nothing Then
                    result = True
                End If
            ElseIf (v2 IsNot Nothing) Then
                result = v1.OrderBy(Function(item) item).SequenceEqual( _
                                v2.OrderBy(Function(item) item))
            End If

            Return result
        End Function
    End Class

End Namespace
