''' <summary>
''' Property bag of parameters handed over together. Plain backing fields with no checks store any
''' value, including Nothing, exactly as given.
''' </summary>
Public Class ProofOfCreationParams
    Private __ErvName As String
    Public Property ErvName() As String
        Get
            Return __ErvName
        End Get
        Set(ByVal Value As String)
            __ErvName = Value
        End Set
    End Property

    ''' <summary>
    ''' The list is not created here and stays Nothing until a caller assigns one.
    ''' </summary>
    Private __arrErvFileNames As ArrayList
    Public Property arrErvFileNames() As ArrayList
        Get
            Return __arrErvFileNames
        End Get
        Set(ByVal Value As ArrayList)
            __arrErvFileNames = Value
        End Set
    End Property

    ''' <summary>
    ''' VerzFromId and VerzFromTo are independent strings, and nothing ties them together or checks
    ''' their order.
    ''' </summary>
    Private __strVerzFromId As String
    Public Property VerzFromId() As String
        Get
            Return __strVerzFromId
        End Get
        Set(ByVal Value As String)
            __strVerzFromId = Value
        End Set
    End Property

    Private __strVerzFromTo As String
    Public Property VerzFromTo() As String
        Get
            Return __strVerzFromTo
        End Get
        Set(ByVal Value As String)
            __strVerzFromTo = Value
        End Set
    End Property

    ''' <summary>
    ''' The MandantID and VerzPath pair also exists on
    ''' model.nachricht.versand.proofOfCreationParams, a separate class with no link to this one.
    ''' </summary>
    Private __sMandantID As String
    Public Property MandantID() As String
        Get
            Return __sMandantID
        End Get
        Set(ByVal Value As String)
            __sMandantID = Value
        End Set
    End Property

    Private __strVerzPath As String
    Public Property VerzPath() As String
        Get
            Return __strVerzPath
        End Get
        Set(ByVal Value As String)
            __strVerzPath = Value
        End Set
    End Property
End Class
