''' <summary>
''' Holds the metadata of one document as plain settable properties, with no validation or behaviour
''' of its own. Every constructor first runs the parameterless one, so strings start as
''' String.Empty, numbers at 0, flags at False and Datum at DateTime.MinValue. The other
''' constructors then overwrite fields, either from a file on disk or from explicit values.
''' </summary>
Public Class clsEGVPDocument
    Private _Key As String
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(value As String)
            _Key = value
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Private _DisplayName As String
    Public Property DisplayName() As String
        Get
            Return _DisplayName
        End Get
        Set(value As String)
            _DisplayName = value
        End Set
    End Property

    Private _Bezeichnung As String

    Public Property Bezeichnung() As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            _Bezeichnung = value
        End Set
    End Property

    Private _FullName As String
    Public Property FullName() As String
        Get
            Return _FullName
        End Get
        Set(value As String)
            _FullName = value
        End Set
    End Property

    Private _AktenNr As String
    Public Property AktenNr() As String
        Get
            Return _AktenNr
        End Get
        Set(value As String)
            _AktenNr = value
        End Set
    End Property

    Private _AdressNr As Integer
    Public Property AdressNr() As Integer
        Get
            Return _AdressNr
        End Get
        Set(value As Integer)
            _AdressNr = value
        End Set
    End Property

    Private _Selected As Boolean
    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(value As Boolean)
            _Selected = value
        End Set
    End Property

    Private _Nr As Integer
    Public Property Nr() As Integer
        Get
            Return _Nr
        End Get
        Set(value As Integer)
            _Nr = value
        End Set
    End Property

    ''' <summary>
    ''' When Datum is filled from a FileInfo it holds only a calendar date, because the creation
    ''' time is cut to midnight. DateTime.MinValue marks that no date was set.
    ''' </summary>
    Private _Datum As Date
    Public Property Datum() As Date
        Get
            Return _Datum
        End Get
        Set(value As Date)
            _Datum = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False, and only the eleven-argument constructor takes a value for it at
    ''' construction.
    ''' </summary>
    Private _Signieren As Boolean
    Public Property Signieren() As Boolean
        Get
            Return _Signieren
        End Get
        Set(value As Boolean)
            _Signieren = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the defaults every other constructor relies on, so a new object holds no Nothing string
    ''' unless one is passed in or assigned later.
    ''' </summary>
    Public Sub New()
        Key = String.Empty
        Name = String.Empty
        DisplayName = String.Empty
        Bezeichnung = String.Empty
        FullName = String.Empty
        AktenNr = String.Empty
        AdressNr = 0
        Selected = False
        Nr = 0
        Datum = DateTime.MinValue
        Signieren = False
    End Sub

    ''' <summary>
    ''' Fills the file-derived fields only when the file exists, so a missing file leaves the object
    ''' at its defaults. Key, Bezeichnung, AktenNr, AdressNr, Nr, Selected and Signieren are not
    ''' touched here. A Nothing argument fails with a NullReferenceException at the Exists check.
    ''' </summary>
    Public Sub New(ByVal fileInfo As System.IO.FileInfo)
        Me.New()

        If fileInfo.Exists Then
            Me.FullName = fileInfo.FullName
            Me.Name = fileInfo.Name
            Me.DisplayName = fileInfo.Name
            ' CreationTime.Date drops the time of day, so a file created at 14:35 yields that day
            ' at 00:00.
            Me.Datum = fileInfo.CreationTime.Date
        End If
    End Sub

    ''' <summary>
    ''' Copies every argument as given, so a Nothing string argument replaces the String.Empty
    ''' default. Signieren stays False.
    ''' </summary>
    Public Sub New(ByVal key As String, ByVal nr As Integer, ByVal selected As Boolean,
                   ByVal adressNr As Integer, ByVal aktenNr As String,
                   ByVal fullName As String, ByVal bezeichnung As String,
                   ByVal name As String, ByVal displayName As String, ByVal datum As Date)
        Me.New()

        Me.Key = key
        Me.Nr = nr
        Me.Selected = selected
        Me.AdressNr = adressNr
        Me.AktenNr = aktenNr
        Me.FullName = fullName
        Me.Bezeichnung = bezeichnung
        Me.Name = name
        Me.DisplayName = displayName
        Me.Datum = datum
        Me.Signieren = False
    End Sub
    ''' <summary>
    ''' Works like the ten-argument overload but also takes the signing flag.
    ''' </summary>
    Public Sub New(ByVal key As String, ByVal nr As Integer, ByVal selected As Boolean,
                   ByVal adressNr As Integer, ByVal aktenNr As String,
                  ByVal fullName As String, ByVal bezeichnung As String, ByVal name As String,
                  ByVal displayName As String, ByVal datum As Date, ByVal signieren As Boolean)
        Me.New()

        Me.Key = key
        Me.Nr = nr
        Me.Selected = selected
        Me.AdressNr = adressNr
        Me.AktenNr = aktenNr
        Me.FullName = fullName
        Me.Bezeichnung = bezeichnung
        Me.Name = name
        Me.DisplayName = displayName
        Me.Datum = datum
        Me.Signieren = signieren
    End Sub
End Class
