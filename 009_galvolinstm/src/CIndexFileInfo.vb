' Holds a counter, a maximum, a file name and a lazily created text buffer for assembling one
' index file's content. It only stores these values and applies no checks between Counter and Max.
Imports System.Text

Friend Class CIndexFileInfo

#Region "Fields"
    Private _Counter As Integer
    Private _Max As Integer
    Private _FileName As String
    Private _FileContent As StringBuilder
#End Region
    Public Sub New()
        _Counter = 0
        _Max = 0
        _FileName = String.Empty
        _FileContent = Nothing
    End Sub
#Region "Properties"

    Public Property Counter() As Integer
        Get
            Return _Counter
        End Get
        Set(value As Integer)
            _Counter = value
        End Set
    End Property


    Public Property Max() As Integer
        Get
            Return _Max
        End Get
        Set(value As Integer)
            _Max = value
        End Set
    End Property


    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property

    Public ReadOnly Property FileContent() As StringBuilder
        Get
            ' The builder is created on first read, so callers always get a non-null instance and
            ' append to it directly; repeated reads return that same instance until the object is
            ' discarded.
            If _FileContent Is Nothing Then _FileContent = New StringBuilder()
            Return _FileContent
        End Get
    End Property
#End Region
End Class
