' Defines the suite's exception hierarchy. RABaseException derives from Exception, and the
' database, DMS and output exceptions derive from it with the same four constructors, so a caller
' can catch RABaseException to handle any of them. RAPrinterException adds a kind and builds its
' message from that kind. Each class is Serializable and has the (SerializationInfo,
' StreamingContext) constructor, which the formatter calls when it rebuilds an exception from a
' stream.
Imports System.Runtime.Serialization

Namespace common.contracts.Exceptions
''' <summary>Base of the suite's own exceptions.</summary>
<Serializable()>
Public Class RABaseException
    Inherits Exception

    ''' <summary>
    ''' Without a message, Exception supplies its own default text.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
    ''' <summary>
    ''' The runtime's serialization calls this when it recreates the exception; a Serializable
    ''' exception without this constructor cannot be deserialized.
    ''' </summary>
    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>A failure of the database layer.</summary>
<Serializable()>
Public Class RADatabaseException
    Inherits RABaseException

    Public Sub New()
    End Sub
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
    ''' <summary>
    ''' Passes the stored state through RABaseException to Exception, which restores message and
    ''' inner exception.
    ''' </summary>
    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>A failure of the document management (DMS).</summary>
<Serializable()>
Public Class RADMSException
    Inherits RABaseException

    Public Sub New()
    End Sub
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>A failure of the output (printing, conversion, mail).</summary>
<Serializable()>
Public Class RAOutputException
    Inherits RABaseException

    Public Sub New()
    End Sub
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>A printing failure of the kind ExceptionType.</summary>
<Serializable()>
Public Class RAPrinterException
    Inherits RABaseException

    ''' <summary>
    ''' Set only by the constructor below, so the kind cannot change after the exception is thrown.
    ''' </summary>
    Public ReadOnly Property ExceptionType As RAPrinterExceptionsType

    ''' <summary>
    ''' The message is the kind's name from ToString (a value without a name becomes its number as
    ''' text), so Message and ExceptionType name the same kind.
    ''' </summary>
    Public Sub New(exceptionType As RAPrinterExceptionsType, innerException As Exception)
        MyBase.New(exceptionType.ToString(), innerException)
        Me.ExceptionType = exceptionType
    End Sub
    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
End Namespace
