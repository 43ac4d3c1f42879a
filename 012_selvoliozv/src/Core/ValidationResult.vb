Namespace Core

''' <summary>Enthält die Ergebnismeldung einer Dateneingabeprüfung.</summary>
Public Class ValidationResult

    ''' <summary>
    ''' Setters are Protected, so only constructors and subclasses change a result.
    ''' </summary>
    Private _state As ResultState
    Private _message As String
    Private _propertyInError As [Enum]

    ''' <summary>Ergebniszustand.</summary>
    Public Property State As ResultState
        Get
            Return _state
        End Get
        Protected Set(value As ResultState)
            _state = value
        End Set
    End Property

    ''' <summary>Meldungstext.</summary>
    Public Property Message As String
        Get
            Return _message
        End Get
        Protected Set(value As String)
            _message = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an, ob die Dateneingabeprüfung erfolgreich war.
    ''' </summary>
    Public ReadOnly Property Good As Boolean
        Get
            ' Warnings count as success; None and all other states do not.
            Return (State = ResultState.Ok OrElse State = ResultState.Warning)
        End Get
    End Property

    ''' <summary>
    ''' Enum-Wert der Eigenschaft, bei der ein Fehler entstanden ist.
    ''' </summary>
    Public Property PropertyInError As [Enum]
        Get
            Return _propertyInError
        End Get
        Protected Set(value As [Enum])
            _propertyInError = value
        End Set
    End Property


    ''' <summary>
    ''' Initalisiert eine neue Instanz der Klasse <seealso cref="ValidationResult"/>.
    ''' </summary>
    Public Sub New()
        ' Overloads without an indicator store the private DefaultIndicator.None. PropertyInError
        ' is therefore not Nothing, and outside code cannot name that value.
        Me.New(ResultState.None, "", DefaultIndicator.None)
    End Sub


    ''' <summary>
    ''' Initalisiert eine neue Instanz der Klasse <seealso cref="ValidationResult"/>.
    ''' </summary>
    ''' <param name="resultState">
    ''' Gibt an, ob die Dateneingabeprüfung erfolgreich war.
    ''' </param>
    Public Sub New(resultState As ResultState)
        Me.New(resultState, "", DefaultIndicator.None)
    End Sub


    ''' <summary>
    ''' Initalisiert eine neue Instanz der Klasse <seealso cref="ValidationResult"/>.
    ''' </summary>
    ''' <param name="resultState">
    ''' Gibt an, ob die Dateneingabeprüfung erfolgreich war.
    ''' </param>
    ''' <param name="theMessage">Meldungstext.</param>
    Public Sub New(resultState As ResultState, theMessage As String)
        Me.New(resultState, theMessage, DefaultIndicator.None)
    End Sub


    ''' <summary>
    ''' Initalisiert eine neue Instanz der Klasse <seealso cref="ValidationResult"/>.
    ''' </summary>
    ''' <param name="resultState">
    ''' Gibt an, ob die Dateneingabeprüfung erfolgreich war.
    ''' </param>
    ''' <param name="theMessage">Meldungstext.</param>
    ''' <param name="propertyIndicator">Eigenschaft, bei der ein Fehler entstanden ist.</param>
    Public Sub New(resultState As ResultState, theMessage As String, propertyIndicator As [Enum])

        State = resultState
        Message = theMessage
        ' The full constructor also accepts Nothing as the indicator.
        PropertyInError = propertyIndicator

    End Sub


    ''' <summary>
    ''' Gibt eine erfolgreiche Dateneingabeprüfung zurück.
    ''' </summary>
    ''' <returns>Neues Erfolgsergebnis.</returns>
    Public Shared Function Success() As ValidationResult
        Return New ValidationResult(ResultState.Ok)
    End Function


    ''' <summary>
    ''' Gibt eine nicht erfolgreiche Dateneingabeprüfung zurück.
    ''' </summary>
    ''' <param name="theMessage">Meldungstext.</param>
    ''' <param name="propertyIndicator">Eigenschaft, bei der ein Fehler entstanden ist.</param>
    ''' <returns>Neues Fehlerergebnis.</returns>
    Public Shared Function Failure(theMessage As String, propertyIndicator As [Enum]) As ValidationResult
        ' Failure is always FunctionalError.
        Return New ValidationResult(ResultState.FunctionalError, theMessage, propertyIndicator)
    End Function


    ''' <summary>Konvertiert das <seealso cref="ValidationResult"/> in ein <seealso cref="OperationResult"/>.</summary>
    ''' <returns>Als <seealso cref="OperationResult"/> repräsentiertes <seealso cref="ValidationResult"/>.</returns>
    Public Function AsOperationResult() As OperationResult
        ' PropertyInError is not carried over.
        Return New OperationResult(State, Message)
    End Function


    Public Overrides Function ToString() As String
        ' Example: (Ok, "", None).
        Return $"({State}, ""{Message}"", {PropertyInError})"
    End Function

    Private Enum DefaultIndicator

        None

    End Enum

End Class
End Namespace
