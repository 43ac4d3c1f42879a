''' <summary>
''' Holds one entry made of a Bezeichnung text, an integer Value, a StringValue and a RawString, all
''' filled together by the four-argument constructor. The parameterless constructor leaves the texts
''' empty and Value at 0. Reading is public, but every setter is Friend, so only code within the
''' same assembly can change an instance after creation.
''' </summary>
Public Class Recht

    Private mBezeichnung As String = ""
    Private miValue As Integer = 0
    Private msValue As String = ""
    Private mRawString As String = ""

    Public Sub New()
        '
        'Constructor
        '
    End Sub

    Public Sub New(ByVal bezeichnung As String, ByVal value As Integer, ByVal stringValue As String, ByVal rawString As String)
        mBezeichnung = bezeichnung
        miValue = value
        msValue = stringValue
        mRawString = rawString
    End Sub

    Property Bezeichnung() As String
        Get
            Return mBezeichnung
        End Get
        Friend Set(ByVal value As String)
            mBezeichnung = value
        End Set
    End Property

    Property Value() As Integer
        Get
            Return miValue
        End Get
        Friend Set(ByVal value As Integer)
            miValue = value
        End Set
    End Property

    Property StringValue() As String
        Get
            Return msValue
        End Get
        Friend Set(ByVal value As String)
            msValue = value
        End Set
    End Property

    Property RawString() As String
        Get
            Return mRawString
        End Get
        Friend Set(ByVal value As String)
            mRawString = value
        End Set
    End Property


End Class
