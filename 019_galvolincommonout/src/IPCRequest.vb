' Holds one inter-process call: the method name, its parameter object, and the response string or
' exception details coming back. The XmlInclude attributes name the three parameter classes so the
' XML serializer can handle them inside the Object-typed Parameters. The live Exception is
' XML-ignored. setResponseException stores it together with an IPCResponseExceptionInfo copy,
' which does serialize, so the receiving side can rebuild the error.
Imports System.Xml.Serialization


<XmlInclude(GetType(PDFFileConversionParameters))>
<XmlInclude(GetType(TiffFileConversionParameters))>
<XmlInclude(GetType(ConvertTextToParameters))>
Public Class IPCRequest

  Public Property MethodName() As String
    Get
      Return m_MethodName
    End Get
    Set(value As String)
      m_MethodName = value
    End Set
  End Property

  Private m_MethodName As String

  Public Property Parameters() As Object
    Get
      Return m_Parameters
    End Get
    Set(value As Object)
      m_Parameters = value
    End Set
  End Property

  Private m_Parameters As Object

  Public Property Response() As String
    Get
      Return m_Response
    End Get
    Set(value As String)
      m_Response = value
    End Set
  End Property

  Private m_Response As String

  Public Property SerializedException() As String
    Get
      Return m_SerializedException
    End Get
    Set(value As String)
      m_SerializedException = value
    End Set
  End Property

  Private m_SerializedException As String

  <XmlIgnore()>
  Public Property Exception() As Exception
    Get
      Return m_Exception
    End Get
    Set(value As Exception)
      m_Exception = value
    End Set
  End Property

  Private m_Exception As Exception

  Public Property TheExceptionInfo() As IPCResponseExceptionInfo
    Get
      Return m_TheExceptionInfo
    End Get
    Set(value As IPCResponseExceptionInfo)
      m_TheExceptionInfo = value
    End Set
  End Property

  Private m_TheExceptionInfo As IPCResponseExceptionInfo

  ''' <summary>
  ''' Method name and response start as empty strings rather than Nothing; Exception and
  ''' SerializedException stay Nothing.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    MethodName = String.Empty
    Parameters = Nothing
    Response = String.Empty
    TheExceptionInfo = Nothing
  End Sub

  ''' <summary>
  ''' Passing Nothing clears both the exception and its info, so a reused request keeps no earlier
  ''' error.
  ''' </summary>
  Public Sub setResponseException(ByVal ex As Exception)
    Me.Exception = ex

    If Not ex Is Nothing Then
      Me.TheExceptionInfo = New IPCResponseExceptionInfo(ex)
    Else
      Me.TheExceptionInfo = Nothing
    End If
  End Sub
End Class
