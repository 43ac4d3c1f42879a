''' <summary>
''' Holds one captured error as a serializable record: the descriptive fields of a Visual Basic
''' ErrObject are copied into plain fields, plus a caller-supplied function name and line number.
''' colError.Addcls fills these properties and appends the record to its list. The properties only
''' read and write their backing fields, with no checks.
''' </summary>
<Serializable()> Public Class clsError

    ''' <summary>
    ''' Keeps the reference to the ErrObject itself. The fields below hold values copied from it, so
    ''' they stay as they were at capture even if the shared Err object is later cleared or reused.
    ''' </summary>
    Private mvarErrorObject As ErrObject

    Private mvarsProgrammfunktion As String
    Private mvarlZeilennummer As Integer

    Private mvarDescription As String
    Private mvarHelpContext As Integer
    Private mvarHelpFile As String
    Private mvarLastDllError As Integer
    Private mvarNumber As Integer
    Private mvarSource As String

    ''' <summary>
    ''' Each getter assigns to the property name, which is the Visual Basic implicit return
    ''' variable, so the backing field is returned unchanged.
    ''' </summary>
    Public Overloads Property Source As String
        Get
            Source = mvarSource
        End Get
        Set(value As String)
            mvarSource = value
        End Set
    End Property

    Public Overloads Property Number As Integer
        Get
            Number = mvarNumber
        End Get
        Set(value As Integer)
            mvarNumber = value
        End Set
    End Property

    Public Overloads Property LastDllError As Integer
        Get
            LastDllError = mvarLastDllError
        End Get
        Set(value As Integer)
            mvarLastDllError = value
        End Set
    End Property

    Public Overloads Property HelpFile As String
        Get
            HelpFile = mvarHelpFile
        End Get
        Set(value As String)
            mvarHelpFile = value
        End Set
    End Property

    Public Overloads Property HelpContext As Integer
        Get
            HelpContext = mvarHelpContext
        End Get
        Set(value As Integer)
            mvarHelpContext = value
        End Set
    End Property

    Public Overloads Property Description As String
        Get
            Description = mvarDescription
        End Get
        Set(value As String)
            mvarDescription = value
        End Set
    End Property

    Public Property lZeilennummer As Integer
        Get
            lZeilennummer = mvarlZeilennummer
        End Get
        Set(value As Integer)
            mvarlZeilennummer = value
        End Set
    End Property

    Public Property sProgrammfunktion As String
        Get
            sProgrammfunktion = mvarsProgrammfunktion
        End Get
        Set(value As String)
            mvarsProgrammfunktion = value
        End Set
    End Property

    Public Property ErrorObject As ErrObject
        Get
            ErrorObject = mvarErrorObject
        End Get
        Set(value As ErrObject)
            mvarErrorObject = value
        End Set
    End Property

    Public Sub Move_From_Source_to_Destination()
    End Sub

End Class
